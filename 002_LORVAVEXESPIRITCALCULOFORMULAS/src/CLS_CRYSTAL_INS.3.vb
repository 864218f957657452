' Calculates payroll concepts for a worker. Each public p_ function reads one concept entry from
' the concepts collection (its Capturado flag and its Cap1, Cap2 and Cap3 inputs), sets that
' entry's Total, and splits it into Exento and Gravado. Several of them also add into shared
' aggregate entries such as PGR1, EX10, EXEN, or overwrite EX17, EX18 and EX19. Exemption caps are
' multiples of a daily base, which is gPARAMS02.UMA_Diario or SalarioMinimoDf depending on the
' concept's flag. p_10C reads the Exento of concepts 10, 17 and 18, so those need to be computed
' before it. The += into aggregates means each function should run once per calculation. Errors
' are shown in a message box and are not rethrown.
Imports Espirit.EstatusOK
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region " SUBROUTINES "

    ''' <summary>
    ''' Splits a double-pay amount of Dias × 2 × SueldoDiario into total, exempt and taxable parts,
    ''' with a cap of 5 daily bases per unit of nExentos. AcumEx is the exemption already used
    ''' earlier. Returns Valores: (0) is the total, (1) is the exempt part for this call, (2) is the
    ''' taxable part, and (3) is the running exempt total after this call. If Dias &lt;= 0, all
    ''' entries stay 0. On an exception a message is shown and no array is returned.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim SalarioBase As Double
        Dim Exento As Double
        ' Holds five Doubles, indices 0 to 4, all starting at 0. Entries that a branch does not
        ' set stay 0, so Valores(2) is 0 in the low-wage branch.
        Dim Valores(4) As Double


        Try
            With mTRABAJADOR
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                If Dias > 0 Then
                    SalarioBase = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Worked example: a base of 100 and nExentos 1 give Exento = 500.
                    Exento = SalarioBase * 5 * nExentos 'D SM por cada prima poner a partir de aqui
                    Valores(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                    ' A worker at or below the minimum wage has the whole amount treated as
                    ' exempt. This test always uses SalarioMinimoDf, even when ExentoUMA selects
                    ' the UMA base for the cap.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Valores(1) = Valores(0)
                        Valores(3) = Valores(0)
                    Else
                        ' Half of the total is exempt up to the cap. Example: SueldoDiario 300 and
                        ' Dias 2 give Valores(0) = 1200. Half is 600, which is above 500, so
                        ' exempt = 500, taxable = 700 and the running total gets 500.
                        If (Valores(0) / 2) <= Exento Then
                            Valores(1) = Valores(0) / 2
                            Valores(2) = Valores(0) / 2
                            Valores(3) = Valores(0) / 2
                        Else
                            Valores(1) = Exento
                            Valores(2) = Valores(0) - Exento
                            Valores(3) = Exento
                        End If
                    End If

                    ' Applies the cap across calls. Continuing the example with AcumEx 200: 200 +
                    ' 500 > 500, so Valores(1) becomes 500 − 200 = 300 (floored at 0) and
                    ' Valores(3) is pinned at the cap of 500.
                    If AcumEx + Valores(3) > Exento Then
                        Valores(1) = Exento - AcumEx
                        If Valores(1) < 0 Then Valores(1) = 0
                        Valores(3) = Exento
                    Else
                        Valores(3) = AcumEx + Valores(3)
                    End If
                End If
            End With

            Return Valores
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_. The difference is that the nExentos argument is replaced by a
    ''' count derived from Dias, so the cap grows with the number of days started.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim SalarioBase As Double
        Dim Exento As Double
        Dim Valores(4) As Double


        Try
            With mTRABAJADOR
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO

                If Dias > 0 Then
                    SalarioBase = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds Dias up to a whole number. Dias 2.5 truncates to 2, and the fraction
                    ' 0.5 > 0 gives 3 (cap = 15 bases). Dias 2 stays 2 (cap = 10 bases).
                    nExentos = IIf((Dias - Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Exento = SalarioBase * 5 * nExentos 'D SM por cada prima poner a partir de aqui
                    Valores(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Valores(1) = Valores(0)
                        Valores(3) = Valores(0)
                    Else
                        If (Valores(0) / 2) <= Exento Then
                            Valores(1) = Valores(0) / 2
                            Valores(2) = Valores(0) / 2
                            Valores(3) = Valores(0) / 2
                        Else
                            Valores(1) = Exento
                            Valores(2) = Valores(0) - Exento
                            Valores(3) = Exento
                        End If
                    End If

                    If AcumEx + Valores(3) > Exento Then
                        Valores(1) = Exento - AcumEx
                        If Valores(1) < 0 Then Valores(1) = 0
                        Valores(3) = Exento
                    Else
                        Valores(3) = AcumEx + Valores(3)
                    End If
                End If
            End With

            Return Valores
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function
#End Region


    ''' <summary>
    ''' Concept 10A is fully taxable. When captured, Cap1 is taken as the amount; otherwise Total
    ''' keeps whatever value it already had. The amount is added into PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' Only a captured entry overwrites Total, so a non-captured 10A still contributes
                ' its existing Total to PGR1 below.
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
    ''' Computes the fixed overtime concept 10C only when it is captured. Cap1 units are paid at
    ''' SueldoDiario / 7 × 2 each. The exempt part is added into EX10 and EXEN.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO

                With mTRABAJADOR
                    With mCONCEPTOS

                        If .Item("10C").Capturado Then
                            ' Example: Cap1 10 and SueldoDiario 350 give 10 × 50 × 2 = 1000.
                            .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            .Item("10C").Exento = 0.0
                            .Item("10C").Gravado = 0.0

                            Dim REFUERZO As Double = 0.0

                            ' Despite its name, this holds one daily base (UMA or minimum wage,
                            ' chosen by AplicaUma = "SI"). The cap is 5 of these.
                            Dim DIASEXENTOS As Double = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim EXENTOSOBRETIEMPO As Double = DIASEXENTOS * 5

                            ' A zero total leaves Exento and Gravado at 0 and adds nothing to EX10
                            ' or EXEN.
                            If .Item("10C").Total = 0 Then Exit Function
                            ' Unlike the helpers above, the low-wage test compares against the
                            ' same base chosen for the cap.
                            If mTRABAJADOR.SueldoDiario <= DIASEXENTOS Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' With a base of 100 the cap is 500. A Total of 1000 gives half =
                                ' 500, which is within the cap, so 500 exempt and 500 taxable. A
                                ' Total of 1400 gives 500 exempt and 900 taxable.
                                If (.Item("10C").Total / 2) <= EXENTOSOBRETIEMPO Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = EXENTOSOBRETIEMPO
                                    .Item("10C").Gravado = .Item("10C").Total - EXENTOSOBRETIEMPO
                                End If
                                ' Concepts 10, 17 and 18 must already hold their Exento for this
                                ' period. Otherwise this sum reflects stale or zero values.
                                REFUERZO = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                If REFUERZO > EXENTOSOBRETIEMPO Then
                                    ' 10, 17 and 18 already take the whole cap, so none of 10C is exempt.
                                    .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total
                                End If
                            End If

                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 12 is fully taxable. A captured Cap1 becomes Total, and the amount is added into
    ''' PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1

                    .Item("PGR1").Total += .Item("12").Total

                    .Item("12").Exento = 0

                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 13. Its Total starts at 0 on every call. Only workers whose trimmed
    ''' ClaveCompania is "001" to "005" get any further processing. The amount is either entered
    ''' directly in Cap1 or derived from paid days. It is fully taxable and is not added into PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim PERIODO As CLS_PERIODO

        Dim EXENTO As Double
        Dim nDias As Integer

        Dim Faltas As Double
        Dim DiasCom As Double
        Dim DiasPend As Double
        Dim GRAVADO As Double

        Dim NETO As Double
        Dim TASA As Double

        Dim MONTO As String

        Dim ND As Boolean = False

        Try

            PERIODO = mPERIODO

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            ' Daily base for the ceiling below: UMA when AplicaUma = "SI", otherwise the minimum
            ' wage.
            EXENTO = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            nDias = PERIODO.Dias

            ND = False
            GRAVADO = 0.0
            CONCEPTOS.Item("13").Total = GRAVADO


            ' For other company codes, Total stays 0 and Exento/Gravado keep their previous
            ' values.
            If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Or TRABAJADOR.ClaveCompania.Trim = "004" Or TRABAJADOR.ClaveCompania.Trim = "005" Then



                ' Sets the ND flag (derive from days) when the entry is not captured, or when it
                ' is captured with Cap1 = 0 and Cap3 = 1. A captured Cap1 of 0 with any other Cap3
                ' forces a zero amount.
                If mCONCEPTOS.Item("13").Capturado Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        GRAVADO = mCONCEPTOS.Item("13").Total
                    Else
                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            ND = True
                        Else
                            GRAVADO = 0
                            mCONCEPTOS.Item("13").Total = GRAVADO
                        End If
                    End If
                Else
                    ND = True
                End If

                If ND Then
                    Dim GRATIFICACION As Boolean = False
                    Dim drs() As DataRow
                    ' Looks up the worker's extra-data row. Single quotes in the key are doubled
                    ' so the DataTable filter expression stays valid. If there is no row, or
                    ' COMP_EJECUTIVA is DBNull, the worker is treated as not eligible.
                    drs = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    GRATIFICACION = False
                    If drs.Length > 0 Then
                        GRATIFICACION = IIf(Not IsDBNull(drs(0).Item("COMP_EJECUTIVA")), drs(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If GRATIFICACION = True Then
                        ' InStr is a plain substring test with no delimiters, so a department code
                        ' that appears inside another listed code also matches. Unlike p_19, the
                        ' lists here are not comma-wrapped.
                        If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) = 0 Then
                            If InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim) = 0 Then

                                ' This first DiasPend value is replaced two lines later. The days
                                ' actually used are DVIG + DVAC + DIASC + DPEND − DAUS + DIASO,
                                ' floored at 0.
                                DiasPend = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total
                                DiasCom = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPEND").Total
                                Faltas = CONCEPTOS.Item("DAUS").Total

                                DiasPend = (CONCEPTOS.Item("DVIG").Total + DiasCom) - Faltas
                                DiasPend = DiasPend + CONCEPTOS.Item("DIASO").Total

                                If DiasPend <= 0 Then DiasPend = 0

                                TASA = 0.13
                                ' Simplifies to EXENTO × 1.3 × DiasPend. Example: a base of 100
                                ' and 15 days give 100 × 10 × 30 × 0.13 / 30 × 15 = 1950.
                                NETO = EXENTO * 10 * 30 * TASA
                                NETO = NETO / 30
                                NETO = NETO * DiasPend

                                ' 13% of daily salary per day, capped by NETO. Example:
                                ' SueldoDiario 1500 and 15 days give 2925, which is cut to 1950.
                                GRAVADO = TRABAJADOR.SueldoDiario * 0.13 * DiasPend

                                If GRAVADO > NETO Then
                                    GRAVADO = NETO
                                End If

                                ' The derived amount is kept in Cap2 as well as Total.
                                CONCEPTOS.Item("13").Cap2 = GRAVADO
                                CONCEPTOS.Item("13").Total = GRAVADO
                            Else  'PUESTO
                                ' An excluded position or department leaves the function with
                                ' Total = 0, but Exento and Gravado are not reset here.
                                Exit Function
                            End If
                        Else
                            'DEPTO
                            Exit Function
                        End If
                    Else
                        'NO ASIGNADO A TRABAJADOR
                    End If
                End If

                ' Reached for direct entry, for zero entry, and for non-eligible workers. In the
                ' last case GRAVADO is still 0, so Gravado becomes 0.
                CONCEPTOS.Item("13").Exento = 0
                CONCEPTOS.Item("13").Gravado = GRAVADO
            End If
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 13A is fully taxable. A captured Cap1 becomes Total, and the amount is added into
    ''' PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1

                    .Item("PGR1").Total += .Item("13A").Total

                    .Item("13A").Exento = 0

                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 14 ignores the Capturado flag. Any nonzero Cap1 overwrites Total; otherwise the
    ''' existing Total is kept. The amount is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 15 pays Cap1 units at twice SueldoDiario, plus Cap2 as a direct amount. It is fully
    ''' taxable and added into PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' A captured entry with Cap1 = 0 resets Total to 0 before Cap2 is added. A
                ' non-captured entry computes Cap1 × 2 × SueldoDiario directly, which is also 0
                ' when Cap1 is 0. Example: Cap1 1.5 and SueldoDiario 400 give 1200, plus Cap2.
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
    ''' Concept 16 is fully exempt and is not added into PGR1. When captured, Cap1 days are paid at
    ''' SueldoDiario; if Cap1 is 0, Cap2 is taken as the amount. When not captured, the existing
    ''' Total is used as is.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 16A takes a captured Cap1 as Total, then adds Cap2 on top of whatever Total holds.
    ''' The result is fully taxable and added into PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1

                    .Item("16A").Total += .Item("16A").Cap2

                    .Item("PGR1").Total += .Item("16A").Total

                    .Item("16A").Exento = 0

                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as 16A for concept 16B: captured Cap1 plus Cap2, fully taxable, added into PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1

                    .Item("16B").Total += .Item("16B").Cap2

                    .Item("PGR1").Total += .Item("16B").Total

                    .Item("16B").Exento = 0

                    .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 17B: captured Cap1 plus Cap2, fully taxable. Unlike 16A and 16B, it is not added
    ''' into PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1

                    .Item("17B").Total += .Item("17B").Cap2

                    .Item("17B").Exento = 0

                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 17 always recomputes Total as Cap1 × 2 × SueldoDiario + Cap2 and adds it into PGR1.
    ''' Half of Total is exempt up to 5 daily bases when Cap1 &lt; 2, or up to 10 daily bases
    ''' otherwise. EX17 is overwritten with the exempt part, not accumulated. p_10C reads this
    ''' Exento.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim EXTRA As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0
                        ' Example with a base of 100 and Cap2 0: Cap1 1 and SueldoDiario 600 give
                        ' Total 1200, half 600 > 500, so 500 exempt and 700 taxable. Cap1 3 gives
                        ' Total 3600, half 1800 > 1000, so 1000 exempt.
                        If .Item("17").Cap1 < 2 Then
                            If (.Item("17").Total / 2) > (EXTRA * 5) Then
                                .Item("17").Exento = EXTRA * 5
                            Else
                                .Item("17").Exento = (.Item("17").Total / 2)
                            End If
                        Else
                            If (.Item("17").Total / 2) > (EXTRA * 10) Then
                                .Item("17").Exento = EXTRA * 10
                            Else
                                .Item("17").Exento = (.Item("17").Total / 2)
                            End If
                        End If
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 18 follows the same rule as concept 17: Total = Cap1 × 2 × SueldoDiario + Cap2, and
    ''' half is exempt up to 5 or 10 daily bases depending on Cap1 &lt; 2. EX18 is overwritten with
    ''' the exempt part, and p_10C reads this Exento.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim EXTRA As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0
                        If .Item("18").Cap1 < 2 Then
                            If (.Item("18").Total / 2) > (EXTRA * 5) Then
                                .Item("18").Exento = EXTRA * 5
                            Else
                                .Item("18").Exento = (.Item("18").Total / 2)
                            End If
                        Else
                            If (.Item("18").Total / 2) > (EXTRA * 10) Then
                                .Item("18").Exento = EXTRA * 10
                            Else
                                .Item("18").Exento = (.Item("18").Total / 2)
                            End If
                        End If
                        .Item("EX18").Total = .Item("18").Exento
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 19, paid as days × SueldoDiario × gPARAMS02.PrimaDominical. One daily base
    ''' per day is exempt, with the base chosen by the Exento_UMA flag rather than AplicaUma. EX19
    ''' is overwritten with the exempt part. The concept is not added into PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim EXTRA, EXENTO As Double

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' Nothing is touched unless Cap1 or Cap2 is nonzero or the entry is captured.
            If CONCEPTOS.Item("19").Cap1 <> 0 Or CONCEPTOS.Item("19").Cap2 <> 0 Or CONCEPTOS.Item("19").Capturado Then
                ' A nonzero Cap2 takes priority and skips every exclusion check below. Example:
                ' Cap2 2, SueldoDiario 500 and PrimaDominical 0.25 give 250. The cap is 100 × 2 =
                ' 200, so 200 is exempt and 50 taxable.
                If CONCEPTOS.Item("19").Cap2 <> 0 Then
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    EXENTO = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS.Item("19").Total > (EXENTO * CONCEPTOS.Item("19").Cap2) Then
                        CONCEPTOS.Item("EX19").Total = EXENTO * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("19").Exento = EXENTO * CONCEPTOS.Item("19").Cap2
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    Else
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    End If

                Else
                    ' A captured entry with both Cap1 and Cap2 at 0 leaves without changes.
                    If CONCEPTOS.Item("19").Cap1 = 0 Then Exit Function

                    ' The parameter lists are matched on comma-wrapped codes. A list must
                    ' therefore start and end with commas, for example ",A,B,", for its first and
                    ' last codes to match. A match clears Capturado and leaves Total, Exento and
                    ' Gravado as they were.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose rest day is "DOMINGO" is excluded the same way, by clearing
                    ' Capturado.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    EXENTO = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Same split as the Cap2 branch, with Cap1 days as the multiplier for both the
                    ' amount and the exemption cap.
                    If CONCEPTOS.Item("19").Total > (EXENTO * CONCEPTOS.Item("19").Cap1) Then
                        CONCEPTOS.Item("EX19").Total = EXENTO * CONCEPTOS.Item("19").Cap1
                        CONCEPTOS.Item("19").Exento = EXENTO * CONCEPTOS.Item("19").Cap1
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    Else
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total
                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

End Class
