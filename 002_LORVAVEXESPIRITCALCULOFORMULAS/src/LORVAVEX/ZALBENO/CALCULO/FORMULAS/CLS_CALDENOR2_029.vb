' Computes the payroll totals of a set of earnings concepts and splits each into an exempt part
' and a taxable part. Each public method reads a concept's capture fields (Capturado, Cap1, Cap2,
' Cap3) from the shared CLS_COLLECTION_CONCEPTOS and the worker's daily wage. It then writes that
' concept's Total, Exento and Gravado, and many also add into accumulator entries such as PGR1,
' EXEN, EX10, EX17, EX18 and EX19. Exemption caps are multiples of either the daily UMA or the
' minimum wage from gPARAMS02, chosen per concept. Some methods read amounts that others write, so
' the order of calls matters. Every method catches its own exceptions and shows them in a message
' box rather than passing them to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports Zalbeno.Calculos
Imports Zalbeno.Constantes


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO


#Region "DATOS GLOBALES"

    ''' <summary>
    ''' Returns a five-slot array: (0) the total paid at double the daily wage for Dias days, (1)
    ''' the exempt part, (2) the taxable part, and (3) the running exempt amount including AcumEx.
    ''' Slot (4) is never written. The exemption cap is five days of UMA or minimum wage per exempt
    ''' unit (nExentos). When Dias is zero or negative, no branch runs and all slots stay zero.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Dim SM As Double
        Dim dMontoEx As Double
        Dim DatosGravado(4) As Double

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If Dias > 0 Then
                ' IIf evaluates both parameter reads before picking one, so both gPARAMS02 values
                ' must be readable whichever flag is passed.
                SM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dMontoEx = SM * 5 * nExentos

                DatosGravado(0) = TRABAJADOR.SueldoDiario * 2 * Dias 'Total a Pagar
                ' This compares against the minimum wage even when ExentoUMA selects the UMA for
                ' the cap. At or below it the whole total is exempt, and (2) is zero unless the
                ' shared-cap check below makes part of it taxable.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DatosGravado(1) = DatosGravado(0)
                    DatosGravado(3) = DatosGravado(0)
                Else
                    ' Example: with a daily wage of 400, Dias 2, SM 100 and nExentos 2, the total
                    ' is 1600 and the cap is 1000. Half of the total is 800, which is within the
                    ' cap, so 800 is exempt and 800 taxable. With AcumEx 300, the sum 1100 passes
                    ' 1000, so the exempt part drops to 700, the taxable part becomes 900, and (3)
                    ' becomes 1000.
                    If DatosGravado(0) / 2 <= dMontoEx Then
                        DatosGravado(1) = DatosGravado(0) / 2
                        DatosGravado(2) = DatosGravado(0) / 2
                        DatosGravado(3) = DatosGravado(0) / 2
                    Else
                        ' Above the cap, exactly dMontoEx is exempt and everything beyond it is
                        ' taxable, not half of the total.
                        DatosGravado(1) = dMontoEx
                        DatosGravado(2) = DatosGravado(0) - dMontoEx
                        DatosGravado(3) = dMontoEx
                    End If

                End If
                ' AcumEx is exemption already used by earlier earnings. The combined amount may
                ' not pass dMontoEx, so only the remainder is exempt, floored at zero, and (3)
                ' stops at the cap. (2) takes the rest of the total.
                If AcumEx + DatosGravado(3) > dMontoEx Then
                    DatosGravado(1) = dMontoEx - AcumEx
                    If DatosGravado(1) < 0 Then DatosGravado(1) = 0
                    DatosGravado(2) = DatosGravado(0) - DatosGravado(1)
                    DatosGravado(3) = dMontoEx
                Else
                    DatosGravado(3) = AcumEx + DatosGravado(3)

                End If
            End If
            Return DatosGravado
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same split and shared-cap rule as SUB_DESCANSO_. The difference is that the
    ''' nExentos argument is replaced by the number of days rounded up, so each started day adds
    ''' another five-day cap unit.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Dim SM As Double
        Dim dMontoEx As Double
        Dim DatosGravado(4) As Double

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            If Dias > 0 Then
                SM = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds Dias up to a whole number through Decimal truncation. For Dias 2.5, the
                ' truncated value is 2 and the fraction 0.5 is above zero, so nExentos becomes 3.
                ' For Dias 3, it stays 3.
                nExentos = IIf((Dias - Convert.ToDouble(Math.Truncate(CDec(Dias)))) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                dMontoEx = SM * 5 * nExentos
                DatosGravado(0) = TRABAJADOR.SueldoDiario * 2 * Dias   'Total a Pagar
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    DatosGravado(1) = DatosGravado(0)
                    DatosGravado(3) = DatosGravado(0)
                Else
                    If DatosGravado(0) / 2 <= dMontoEx Then
                        DatosGravado(1) = DatosGravado(0) / 2
                        DatosGravado(2) = DatosGravado(0) / 2
                        DatosGravado(3) = DatosGravado(0) / 2
                    Else
                        DatosGravado(1) = dMontoEx
                        DatosGravado(2) = DatosGravado(0) - dMontoEx
                        DatosGravado(3) = dMontoEx
                    End If

                End If
                If AcumEx + DatosGravado(3) > dMontoEx Then
                    DatosGravado(1) = dMontoEx - AcumEx
                    If DatosGravado(1) < 0 Then DatosGravado(1) = 0
                    DatosGravado(2) = DatosGravado(0) - DatosGravado(1)
                    DatosGravado(3) = dMontoEx
                Else
                    DatosGravado(3) = AcumEx + DatosGravado(3)

                End If
            End If
            Return DatosGravado
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Double overtime hours taken as a captured amount. The concept is fully taxable and is added
    ''' to the PGR1 accumulator.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'BLOQUE calculo de percepciones 
                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 is increased, not assigned, so calling this twice for the same concepts
                ' adds the total twice.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime priced from Cap1 hours. It is exempt up to half of the total, capped at five
    ''' days of UMA or minimum wage. That cap is shared with the exempt amounts of concepts 10, 17
    ''' and 18, so those must be computed before this runs.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc
            With mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado = True Then
                    ' The hourly rate is derived as a seventh of the daily wage, and it is paid
                    ' double. For example, with Cap1 3 and a daily wage of 350, the total is 3 ×
                    ' 50 × 2 = 300.
                    .Item("10C").Total = .Item("10C").Cap1 * (TRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim SM As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim dMONTOex As Double = SM * 5

                    If .Item("10C").Total <> 0 Then
                        ' Here the wage is compared against the selected SM (UMA or minimum wage),
                        ' unlike the helper functions. A worker at or below it gets the whole
                        ' total exempt, and the shared-cap check inside the Else branch does not
                        ' run.
                        If TRABAJADOR.SueldoDiario <= SM Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= dMONTOex Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2

                            Else
                                .Item("10C").Exento = dMONTOex
                                .Item("10C").Gravado = .Item("10C").Total - dMONTOex
                            End If

                            'HORAS EXTRAS DOBLES
                            Dim AcumEx As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            ' The exempt amounts already taken by concepts 10, 17 and 18 use up
                            ' part of the same cap. Only the remainder can be exempt, floored at
                            ' zero, and the taxable part absorbs the difference.
                            If (AcumEx + .Item("10C").Exento) > dMONTOex Then
                                .Item("10C").Exento = dMONTOex - AcumEx
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If

                        ' The final exempt amount is added to both the EX10 and EXEN accumulators.
                        ' Nothing is added when Total is zero or the concept is not captured.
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
    ''' Salary compensation taken from Cap1 when captured. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("12").Capturado = True Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation. A nonzero captured Cap1 is used directly. Otherwise it is computed
    ''' as 0.13 of the daily wage per accrued vacation day, capped at 0.13 of ten minimum-wage (or
    ''' UMA) days per vacation day. It applies only when the worker's extra-data row enables
    ''' COMP_EJECUTIVA.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim SM As Double = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DIAS_LABORADOS As Integer = PERIODO.Dias
                Dim salario_integrado As Double = 0
                Dim DMONTOex As Double
                Dim EJECUTIVA As Boolean = False
                ' Total is reset to zero first. Any path that pays nothing, including the early
                ' exits below, leaves it at zero.
                .Item("13").Total = salario_integrado
                ' Uncaptured concepts, and captured ones with Cap1 zero and Cap3 equal to 1, take
                ' the computed executive path. Captured ones with Cap1 zero and any other Cap3 pay
                ' zero.
                If mCONCEPTOS.Item("13").Capturado = True Then
                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                        salario_integrado = mCONCEPTOS.Item("13").Total
                    Else
                        'Ejecutiva
                        If mCONCEPTOS.Item("13").Cap3 = 1 Then
                            EJECUTIVA = True
                        Else
                            salario_integrado = 0
                            mCONCEPTOS.Item("13").Total = salario_integrado
                        End If
                    End If
                Else
                    EJECUTIVA = True
                End If

                If EJECUTIVA Then
                    ' Single quotes in the worker key are doubled so that the DataTable.Select
                    ' filter expression stays well formed. If no row matches, EJECUTIVA_PARAM
                    ' stays False and nothing is paid.
                    Dim dr() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim retorno As String
                    Dim EJECUTIVA_PARAM As Boolean = False
                    Dim dias_vaccion As Double
                    Dim devengadas As Double = 0
                    Dim descontadas As Double = 0
                    Dim FACTOR As Double

                    If dr.Length > 0 Then
                        ' A DBNull flag counts as False.
                        EJECUTIVA_PARAM = IIf(IsDBNull(dr(0).Item("COMP_EJECUTIVA")) = False, dr(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    If EJECUTIVA_PARAM Then
                        ' InStr does a case-sensitive substring search with no delimiters, so a
                        ' department or position key that appears anywhere inside the exclusion
                        ' list stops the method. In that case Exento and Gravado are left
                        ' unchanged.
                        If (InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim, CompareMethod.Binary)) <> 0 Then Exit Function
                        If (InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim, CompareMethod.Binary)) <> 0 Then Exit Function

                        dias_vaccion = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                        devengadas = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                        descontadas = .Item("DAUS").Total
                        ' The day count is DVIG plus accrued days (DVAC, DIASC, DPEND) minus DAUS,
                        ' plus DIASO, floored at zero below. These entries must already hold their
                        ' totals when this runs.
                        dias_vaccion = .Item("DVIG").Total + devengadas - descontadas
                        dias_vaccion += .Item("DIASO").Total

                        If dias_vaccion <= 0 Then
                            dias_vaccion = 0
                        End If

                        FACTOR = 0.13
                        ' The cap reduces to SM × 10 × 0.13 × days. For example, with SM 100 and
                        ' 15 days the cap is 1950. A daily wage of 500 gives 500 × 0.13 × 15 =
                        ' 975, which is under the cap and is paid in full.
                        DMONTOex = ((SM * 10) * 30) * 0.13 / 30 * dias_vaccion
                        salario_integrado = TRABAJADOR.SueldoDiario * 0.13 * dias_vaccion

                        If salario_integrado > DMONTOex Then
                            salario_integrado = DMONTOex
                        End If
                        .Item("13").Cap2 = salario_integrado
                        .Item("13").Total = salario_integrado
                    End If
                End If

                ' The executive amount is entirely taxable, and unlike most concepts here it is
                ' not added to PGR1.
                .Item("13").Exento = 0
                .Item("13").Gravado = salario_integrado
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured amount paid as is. It is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("13A").Capturado = True Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent compensation. It is chosen by Cap1 being nonzero rather than by Capturado. When Cap1 is
    ''' zero, Total keeps its prior value and that value is still added to PGR1. The concept is
    ''' fully taxable.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts paid at twice the daily wage per Cap1 shift, plus any fixed amount in Cap2. A
    ''' captured Cap1 of zero forces the shift part to zero, but Cap2 is still added. The concept is
    ''' fully taxable and not added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is either Cap1 days at the daily wage or, when Cap1 is zero, the fixed amount in
    ''' Cap2. The whole total is exempt. An uncaptured concept keeps its prior Total and is still
    ''' marked fully exempt.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("16").Capturado = True Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured amount from Cap1 plus the extra in Cap2. It is fully taxable and added to PGR1.
    ''' Without capture, Cap2 is added onto the previous Total.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("16A").Capturado = True Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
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
    ''' Works the same way as 16A: Cap1 when captured, plus Cap2, fully taxable, and added to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("16B").Capturado = True Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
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
    ''' Works the same way as 16A: Cap1 when captured, plus Cap2, fully taxable, and added to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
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
    ''' Holiday worked, paid at double the daily wage per Cap1 day plus Cap2. Half of the total is
    ''' exempt, capped at five SM days for fewer than two days worked and ten SM days otherwise. The
    ''' exempt amount is also written to EX17, and p_10C reads it afterwards.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Sm As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("17").Total = (.Item("17").Cap1 * TRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total

                .Item("17").Exento = 0
                ' Example: Cap1 1, a daily wage of 300, Cap2 0 and SM 100 give a total of 600.
                ' Half of it is 300, which is under the cap of 500, so 300 is exempt and 300
                ' taxable. With Cap1 3 the total is 1800, and half of it (900) is under the
                ' ten-day cap of 1000.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > Sm * 5 Then
                        .Item("17").Exento = Sm * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > Sm * 10 Then
                        .Item("17").Exento = Sm * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                ' EX17 is assigned, not accumulated, so it always reflects only this concept's
                ' latest calculation.
                .Item("EX17").Total = .Item("17").Exento

                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest day worked, with the same pricing, the same five- or ten-SM-day cap on half of the
    ''' total, and the same PGR1 accumulation as p_17. Its exempt amount goes to EX18, which p_10C
    ''' also reads.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim Sm As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                .Item("18").Total = (.Item("18").Cap1 * TRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total

                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > Sm * 5 Then
                        .Item("18").Exento = Sm * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > Sm * 10 Then
                        .Item("18").Exento = Sm * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                .Item("EX18").Total = .Item("18").Exento

                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sunday premium. It is the premium rate from gPARAMS02 applied to the daily wage per Sunday,
    ''' with up to one SM day per Sunday exempt. Sundays in Cap2 take priority over Cap1. Only the
    ''' Cap1 path applies the exclusion lists and the Sunday-rest check.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                Dim Sm As Double
                'Prima Dominical
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' The Cap2 path pays without consulting the type, department, position or
                    ' rest-day exclusions.
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Sm = IIf(mCONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > Sm * .Item("19").Cap2 Then
                            .Item("EX19").Total = Sm * .Item("19").Cap2
                            .Item("19").Exento = Sm * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' Each exclusion list is searched for the key wrapped in commas, so a list
                        ' entry matches only when the list itself has commas on both sides of it,
                        ' including the first and last entries. An excluded worker has Capturado
                        ' cleared and the method exits, leaving Total and Exento as they were.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + TRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + TRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + TRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose first or second rest day is Sunday gets no premium on
                        ' this path.
                        If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Sm = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: Cap1 2, a daily wage of 400 and a premium rate of 0.25 give a
                        ' total of 200. With SM 100 the cap is 200, and the total does not exceed
                        ' it, so all 200 is exempt and EX19 is set to 200.
                        If .Item("19").Total > Sm * .Item("19").Cap1 Then
                            .Item("EX19").Total = Sm * .Item("19").Cap1
                            .Item("19").Exento = Sm * .Item("19").Cap1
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
        End Try
    End Function

#End Region

End Class


End Namespace
