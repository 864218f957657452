' Works out pay concepts for one worker in a payroll run. Each public p_ method reads the captured
' inputs of one concept code from the shared concept collection (Capturado, Cap1, Cap2, Cap3),
' sets its Total, and splits it into an Exento and a Gravado part. Most of them also add into
' summary items such as "PGR1", "EX10" or "EXEN", so each should run once per worker and period,
' and p_10C must run after concepts "10", "17" and "18". Exempt caps come from gPARAMS02, scaled
' by UMA_Diario or SalarioMinimoDf. Errors are shown in a dialog and not rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS

Imports System.Data
Imports System.Windows.Forms
Imports System.Math
Imports System.DateTime
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array for a rest-day amount: 0 is the total, 1 the exempt part, 2 the
    ''' taxable part, 3 the running exempt total after this amount, and 4 is never written and stays
    ''' 0. The cap is 5 times the daily base for each of nExentos days, and AcumEx holds exemption
    ''' already used against that cap.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double, _
                                   ByVal AcumEx As Double, _
                                   ByVal ExentoUMA As Boolean) As Double()
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasProp As Double
            Dim SueldoExento As Double
            Dim mRes(4) As Double

            ' When Dias is zero or negative the array comes back as all zeros.
            If Dias > 0 Then
                DiasProp = IIf(ExentoUMA, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' Example: with a daily base of 100 and nExentos = 2 the cap is 100 * 5 * 2 =
                ' 1000.
                SueldoExento = (DiasProp * 5) * nExentos
                mRes(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                ' This test always uses SalarioMinimoDf, even when ExentoUMA picked UMA_Diario for
                ' the cap. A worker at or below that wage gets the whole double pay as exempt and
                ' slot 2 stays 0, although the cap check below can still cut it.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mRes(1) = mRes(0)
                    mRes(3) = mRes(0)
                Else
                    ' Example: wage 300 and Dias 1 give a total of 600. Half of it, 300, fits
                    ' under a cap of 1000, so exempt is 300 and taxable is 300.
                    If (mRes(0) / 2) <= SueldoExento Then
                        mRes(1) = mRes(0) / 2
                        mRes(2) = mRes(0) / 2
                        mRes(3) = mRes(0) / 2
                    Else
                        mRes(1) = SueldoExento
                        mRes(2) = mRes(0) - SueldoExento
                        mRes(3) = SueldoExento
                    End If
                End If
                ' Carries on the example above: with AcumEx 800, 800 + 300 exceeds 1000, so exempt
                ' drops to 200, taxable becomes 400 and the running total is pinned at 1000. A
                ' negative remainder is clamped to 0, which makes the whole amount taxable.
                If (AcumEx + mRes(3)) > SueldoExento Then
                    mRes(1) = SueldoExento - AcumEx
                    If mRes(1) < 0 Then mRes(1) = 0
                    mRes(2) = mRes(0) - mRes(1)
                    mRes(3) = SueldoExento
                Else
                    mRes(3) = AcumEx + mRes(3)
                End If
            End If
            Return mRes

        Catch ex As Exception

            ' After the dialog the function reaches its end without a Return, so the caller
            ' receives Nothing instead of an array.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Does the same split as SUB_DESCANSO_. The one difference is that the nExentos argument is
    ''' replaced by Dias rounded up to a whole day, so the cap follows the days worked on holidays.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal Dias As Double, _
                               ByVal MontoAnterior As Double, _
                               ByVal nExentos As Double, _
                               ByVal AcumEx As Double, _
                               ByVal ExentoUMA As Boolean) As Double()
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasProp As Double
            Dim SueldoExento As Double
            Dim mRes(4) As Double

            If Dias > 0 Then
                DiasProp = IIf(ExentoUMA, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ZALBENO.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' Example: Dias 2.5 truncates to 2, and the fraction 0.5 is above 0, so nExentos
                ' becomes 3. Dias 2 stays 2.
                nExentos = IIf(Dias - Math.Truncate(CDec(Dias)) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                SueldoExento = DiasProp * 5 * nExentos
                mRes(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mRes(1) = mRes(0)
                    mRes(3) = mRes(0)
                Else
                    If (mRes(0) / 2) <= SueldoExento Then
                        mRes(1) = mRes(0) / 2
                        mRes(2) = mRes(0) / 2
                        mRes(3) = mRes(0) / 2
                    Else
                        mRes(1) = SueldoExento
                        mRes(2) = mRes(0) - SueldoExento
                        mRes(3) = SueldoExento
                    End If
                End If
                If (AcumEx + mRes(3)) > SueldoExento Then
                    mRes(1) = SueldoExento - AcumEx
                    If mRes(1) < 0 Then mRes(1) = 0
                    mRes(2) = mRes(0) - mRes(1)
                    mRes(3) = SueldoExento
                Else
                    mRes(3) = AcumEx + mRes(3)
                End If
            End If
            Return mRes

        Catch ex As Exception

            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When the concept is captured, Cap1 is the amount. Otherwise the Total already on the item is
    ''' kept. The whole amount is taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' PGR1 is added to and never reset here, so a second call for the same worker
                ' counts this amount twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays fixed overtime hours at double the hourly rate. It caps the exemption at 5 times the
    ''' chosen daily base, and it only acts when the concept is captured. It adds its exempt part to
    ''' EX10 and EXEN but not to PGR1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                Dim UMA As Double
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim SueldoExento As Double
                With mCONCEPTOS
                    TRABAJADOR = mTRABAJADOR
                    If .Item("10C").Capturado Then
                        ' The hourly rate is SueldoDiario / 7. Example: 3 hours at a wage of 700
                        ' give 3 * 100 * 2 = 600.
                        .Item("10C").Total = .Item("10C").Cap1 * ((TRABAJADOR.SueldoDiario) / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0

                        UMA = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        SueldoExento = UMA * 5
                        ' A zero total leaves here with Exento and Gravado both at 0, so nothing
                        ' is added to EX10 or EXEN.
                        If .Item("10C").Total = 0 Then Exit Function
                        ' Unlike the private helpers, this compares the wage with the base chosen
                        ' by AplicaUma, not always with SalarioMinimoDf.
                        If TRABAJADOR.SueldoDiario <= UMA Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If (.Item("10C").Total / 2) <= SueldoExento Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = SueldoExento
                                .Item("10C").Gravado = .Item("10C").Total - SueldoExento
                            End If

                            Dim mMontoPrestaciones As Double
                            ' Reads the exempt amounts of concepts "10", "17" and "18", so those
                            ' must be computed before this method runs for the result to reflect
                            ' them.
                            mMontoPrestaciones = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                            ' Inside this branch SueldoExento minus the larger sum is always
                            ' negative, so the clamp below sets Exento to 0 and the whole 10C
                            ' total becomes taxable.
                            If mMontoPrestaciones > SueldoExento Then
                                .Item("10C").Exento = SueldoExento - mMontoPrestaciones
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If


                        End If
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento

                    End If
                End With


            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_10A for concept "12": Cap1 when captured, otherwise the existing Total. It
    ''' adds to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    If .Item("12").Capturado Then
                            .Item("12").Total = .Item("12").Cap1

                    End If
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''p_13_COMPENSACION_EJECUTIVA_
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes the executive compensation for concept "13", and only for company keys "001" to
        ' "005". For any other company the Total is reset to 0 and Exento and Gravado are left as
        ' they were. A captured non-zero Cap1 is used as is. Otherwise the amount is calculated
        ' when the concept is not captured, or when it is captured with Cap1 = 0 and Cap3 = 1.
        ' Unlike most concepts here, it does not add into PGR1.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            Dim Q4 As Double


            With oCONCEPTOS
                Dim Maximo30 As Double
                Dim Tope As Boolean = False

                Dim nPeriodos As Integer


                Dim DiasTrabajados As Double
                Dim PorcentajeCalculo As Double
                Dim TopeCEEdo As Double
                Dim TopeMensual As Double
                Dim PagoCE As Double
                Dim Ausencia_Cal As Double
                Dim Imss_Cal As Double
                Dim Vacaciones_Cal As Double
                Dim Pendiente_Cal As Double
                Dim DescuentoAusencia As Double = 0
                Dim BonoAusencia As Double = 0
                ' AplicaUma = "SI" selects UMA_Diario, and any other value selects
                ' SalarioMinimoDf. This base scales the 10-day cap below.
                Dim UMA As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                nPeriodos = oPERIODO.Dias
                Q4 = 0
                ' Resets the Total before the company test, so workers outside the listed
                ' companies end with 0.
                .Item("13").Total = Q4
                If (oTRABAJADOR.ClaveCompania.Trim = "001" _
                   Or oTRABAJADOR.ClaveCompania.Trim = "002" _
                   Or oTRABAJADOR.ClaveCompania.Trim = "003" _
                   Or oTRABAJADOR.ClaveCompania.Trim = "004" _
                   Or oTRABAJADOR.ClaveCompania.Trim = "005") Then

                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            Q4 = mCONCEPTOS.Item("13").Total
                        Else
                            ' A captured zero Cap1 with any Cap3 other than 1 means no payment.
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then '' APLICA CANTIDAD BRUTA
                                Tope = True
                            Else
                                Q4 = 0
                                mCONCEPTOS.Item("13").Total = Q4
                            End If

                        End If

                    Else
                        Tope = True
                    End If



                    If Tope = True Then
                        Dim rDATA_EXTRA As DataRow()
                        Dim nCOMP_EJECUTIVA As Boolean = False
                        ' Single quotes in the worker key are doubled so the DataTable filter
                        ' expression stays a valid string literal.
                        rDATA_EXTRA = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        If rDATA_EXTRA.Length > 0 Then
                            ' A DBNull flag counts as False. If no row matches, Q4 stays 0 and the
                            ' concept is fully taxable at 0.
                            nCOMP_EJECUTIVA = IIf(Not IsDBNull(rDATA_EXTRA(0)("COMP_EJECUTIVA")), rDATA_EXTRA(0)("COMP_EJECUTIVA"), False)
                        End If
                        If nCOMP_EJECUTIVA Then
                            ' These exits skip the Exento/Gravado assignment below, so those keep
                            ' their prior values. The key and the list are wrapped in commas, so
                            ' only a whole entry of the parameter string matches.
                            If oTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & oTRABAJADOR.ClaveDepartamento.Trim & ",", CompareMethod.Binary) <> 0 Then Exit Function
                            If oTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & oTRABAJADOR.ClavePuesto.Trim & ",", CompareMethod.Binary) <> 0 Then Exit Function
                            DiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total

                            Vacaciones_Cal = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            Ausencia_Cal = .Item("DAUS").Total

                            ' Days counted are DVIG plus the vacation-type days (DVAC, DIASC,
                            ' DPEND), minus absences DAUS, plus DIASO.
                            DiasTrabajados = .Item("DVIG").Total + Vacaciones_Cal - Ausencia_Cal
                            DiasTrabajados += .Item("DIASO").Total

                            ' Absences larger than the days counted would otherwise give a
                            ' negative payment.
                            If DiasTrabajados <= 0 Then DiasTrabajados = 0


                            PorcentajeCalculo = 13 / 100
                            TopeCEEdo = UMA * 10
                            ' PagoCE simplifies to 1.3 * UMA * days, so the payment is 13% of the
                            ' lower of SueldoDiario and 10 * UMA, times the days. Example: UMA
                            ' 100, wage 1500, 15 days gives Q4 = 195 * 15 = 2925, which is capped
                            ' to PagoCE = 130 * 15 = 1950.
                            TopeMensual = (TopeCEEdo * 30) * (13 / 100)
                            PagoCE = (TopeMensual / 30) * DiasTrabajados
                            Q4 = (oTRABAJADOR.SueldoDiario * (13 / 100)) * DiasTrabajados
                            If Q4 > PagoCE Then Q4 = PagoCE
                            ' Stores the calculated amount in Cap2 as well as in Total, so it can
                            ' be seen apart from a captured Cap1.
                            .Item("13").Cap2 = Q4
                            .Item("13").Total = Q4
                        End If
                    End If   ''TOPE

                    ' All of concept "13" is taxable. A captured Cap1 also lands here through Q4.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = Q4

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''p_13A_COMPENSACION_EJECUTIVA_
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same pattern as p_10A for concept "13A": Cap1 when captured, otherwise the existing
        ' Total. It adds to PGR1 and is fully taxable.
        Try
            With mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc
                TRABAJADOR = mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13A").Capturado Then
                        .Item("13A").Total = .Item("13A").Cap1

                    End If

                    .Item("PGR1").Total += .Item("13A").Total
                    .Item("13A").Exento = 0
                    .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR

                    ' This method tests for a non-zero Cap1, not the Capturado flag. A zero Cap1
                    ' keeps whatever Total the item already had.
                    If .Item("14").Cap1 <> 0 Then
                        .Item("14").Total = .Item("14").Cap1
                    End If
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
    ''' Pays double shifts at two daily wages each, plus Cap2 as an extra amount. The whole result
    ''' goes to PGR1 and is taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When captured, a zero Cap1 forces the Total to 0. When not captured, Cap1 is
                ' still multiplied, which also gives 0 if Cap1 is 0.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Example: Cap1 1, wage 500 and Cap2 100 give 1 * 1000 + 100 = 1100.
                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0

                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    ' When captured, Cap1 counts days at the daily wage. If Cap1 is 0, Cap2 is
                    ' taken as a direct amount. When not captured, the existing Total is kept.
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * TRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If

                    End If

                    ' Concept "16" is fully exempt and does not add into PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    ' When captured, Cap1 sets the Total. Otherwise the existing Total is kept.
                    If .Item("16A").Capturado Then
                        .Item("16A").Total = .Item("16A").Cap1

                    End If
                    ' Cap2 is added on top of the Total in every case, so an uncaptured item grows
                    ' by Cap2 on each call.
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
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    ' Same pattern as p_16A for concept "16B": the captured Cap1 plus Cap2. It
                    ' adds to PGR1 and is fully taxable.
                    If .Item("16B").Capturado Then
                        .Item("16B").Total = .Item("16B").Cap1


                    End If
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
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    ' Same pattern as p_16A for concept "17B": the captured Cap1 plus Cap2. It
                    ' adds to PGR1 and is fully taxable.
                    If .Item("17B").Capturado Then
                        .Item("17B").Total = .Item("17B").Cap1

                    End If
                    .Item("17B").Total += .Item("17B").Cap2

                    .Item("PGR1").Total += .Item("17B").Total
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO


                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    Dim UMA As Double
                    ' AplicaUma = "SI" selects UMA_Diario, and any other value selects
                    ' SalarioMinimoDf, as the exempt base.
                    UMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Computed without checking Capturado: Cap1 days at double wage plus Cap2 as
                    ' an extra amount.
                    .Item("17").Total = (.Item("17").Cap1 * TRABAJADOR.SueldoDiario) * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    ' Half of the total is exempt, capped at 5 times the base when Cap1 is under 2
                    ' and at 10 times the base otherwise. Example: base 100, Cap1 1, wage 800
                    ' gives a total of 1600; half is 800, which exceeds 500, so 500 is exempt and
                    ' 1100 taxable.
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (UMA * 5) Then
                            .Item("17").Exento = UMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If (.Item("17").Total / 2) > (UMA * 10) Then
                            .Item("17").Exento = UMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned, not added to, so it always holds only this concept's
                    ' exempt amount. p_10C reads that exempt amount.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO

                With mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc
                    TRABAJADOR = mTRABAJADOR
                    Dim UMA As Double
                    UMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Same formula as concept "17": Cap1 days at double wage plus Cap2, again
                    ' without checking Capturado.
                    .Item("18").Total = (.Item("18").Cap1 * TRABAJADOR.SueldoDiario) * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0

                    ' The cap steps from 5 to 10 times the base once Cap1 reaches 2. Example: Cap1
                    ' 2 and wage 800 give 3200, half is 1600, and the cap of 1000 makes 1000
                    ' exempt and 2200 taxable.
                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > (UMA * 5) Then
                            .Item("18").Exento = UMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If (.Item("18").Total / 2) > (UMA * 10) Then
                            .Item("18").Exento = UMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is overwritten with this concept's exempt amount, which p_10C later
                    ' reads.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium. Cap2 Sundays are paid with no exclusion checks, while Cap1
    ''' Sundays go through the exclusion lists and the rest-day test first. It exempts up to one
    ''' daily base per Sunday and does not add into PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim UMA As Double
            Dim UMA1 As Double
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            With oCONCEPTOS

                ' Does nothing unless an amount or the Capturado flag is present. In that case
                ' Total, Exento and Gravado keep their prior values.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' This method picks the base with the boolean Exento_UMA, not the
                        ' AplicaUma text used by the other concepts.
                        UMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: wage 400, a premium factor of 0.25 and 2 Sundays give 200. The
                        ' cap is 100 * 2 = 200, which is not exceeded, so all 200 is exempt.
                        If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                            .Item("EX19").Total = UMA * .Item("19").Cap2
                            .Item("19").Exento = UMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap1 <> 0 Then
                            ' Only the worker's key is wrapped in commas, so a match needs the
                            ' parameter string itself to have a comma on each side of the entry,
                            ' including the first and last ones. The exits below clear Capturado
                            ' and leave Total, Exento and Gravado unchanged.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oTRABAJADOR.TipoTrabajador.Trim & ",", CompareMethod.Binary) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",", CompareMethod.Binary) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",", CompareMethod.Binary) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' A worker whose first or second rest day is "DOMINGO" gets no premium
                            ' for Cap1 Sundays.
                            If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            ' Same calculation as the Cap2 branch, with Cap1 as the count of
                            ' Sundays both for the pay and for the exempt cap.
                            .Item("19").Total = .Item("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            UMA = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (UMA * .Item("19").Cap1) Then
                                .Item("EX19").Total = UMA * .Item("19").Cap1
                                .Item("19").Exento = UMA * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
End Namespace
