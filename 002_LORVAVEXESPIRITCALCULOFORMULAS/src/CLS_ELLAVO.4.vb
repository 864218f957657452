' Computes payroll perception concepts for one worker and one period. Each method reads the
' captured inputs of one concept in mCONCEPTOS (Capturado, Cap1, Cap2, Cap3), derives its Total,
' and splits that Total into Exento and Gravado. Several methods also add to shared group
' accumulators (PGR1, PGR2, PGR3, EXEN) with +=, so a collection must be run through each method
' only once per calculation, or the totals pile up. Premiums and the savings fund read day
' concepts such as DVIG, DNOM and DVAC, plus concept 14, so those must be filled before these
' methods run. Every error is shown in a message box and swallowed, and no method assigns its
' Object return value, so each returns Nothing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

    '/////////////////////////////////////////////////////////////////////////
    '///PERCEPCIONES
    'Fondo Fijo P1
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The single-line Else If chain takes the first nonzero of Cap1, Cap2, Cap3; for
                ' example Cap1=0, Cap2=500, Cap3=200 gives 500. If all three are zero, Total is
                ' not reset and keeps whatever value it already held.
                If .Item("24").Cap1 <> 0 Then .Item("24").Total = .Item("24").Cap1 Else If .Item("24").Cap2 <> 0 Then .Item("24").Total = .Item("24").Cap2 Else If .Item("24").Cap3 <> 0 Then .Item("24").Total = .Item("24").Cap3
                '******24 suman al mismo concepto
                .Item("PGR1").Total += .Item("24").Total
                ' Exento is forced to 0, so the whole Total is taxable and Gravado equals Total.
                ' The Total was already added to the PGR1 group above.
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            ' Any exception, such as a missing key in the collection, stops the remaining
            ' assignments and is shown instead of thrown, so the rest of the payroll keeps
            ' running.
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
    'Incentivos P15
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Same first-nonzero rule as concept 24; when all captures are zero the previous
                ' Total is kept and added to PGR1 again.
                If .Item("25").Cap1 <> 0 Then .Item("25").Total = .Item("25").Cap1 Else If .Item("25").Cap2 <> 0 Then .Item("25").Total = .Item("25").Cap2 Else If .Item("25").Cap3 <> 0 Then .Item("25").Total = .Item("25").Cap3
                '******25 suman al mismo concepto
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim X_PERIODO As CLS_PERIODO = mPERIODO
                ' Resetting first means the concept pays nothing outside the month-end fortnight,
                ' even when values were captured.
                .Item("27").Total = 0
                ' The concept is paid only for QUINCENAL periods flagged IsMesFin. Because this
                ' uses And, both operands are always evaluated. Outside this branch, Exento and
                ' Gravado are left untouched.
                If X_PERIODO.Categoria = "QUINCENAL" And X_PERIODO.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1
                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If
                    ' PGR1 is fed only inside the month-end branch, so other periods contribute
                    ' nothing to the group.
                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim X_PERIODO As CLS_PERIODO = mPERIODO
                .Item("27B").Total = 0
                ' Only Cap1 counts, and only when the concept is marked captured. Otherwise Total
                ' stays 0 and adds 0 to PGR1.
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    'Intereses
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Same first-nonzero capture rule; a Total left from before survives when all
                ' captures are zero.
                If .Item("28").Cap1 <> 0 Then .Item("28").Total = .Item("28").Cap1 Else If .Item("28").Cap2 <> 0 Then .Item("28").Total = .Item("28").Cap2 Else If .Item("28").Cap3 <> 0 Then .Item("28").Total = .Item("28").Cap3
                '******28 suman al mismo concepto
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Same first-nonzero capture rule, fully taxable and added to PGR1.
                If .Item("29").Cap1 <> 0 Then .Item("29").Total = .Item("29").Cap1 Else If .Item("29").Cap2 <> 0 Then .Item("29").Total = .Item("29").Cap2 Else If .Item("29").Cap3 <> 0 Then .Item("29").Total = .Item("29").Cap3
                '******29 suman al mismo concepto
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    'Aguinaldo
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim X_TOPE As Double
        Try
            ' When captured, Cap1 is a number of days valued at SueldoDiario and Cap2 is a direct
            ' amount. Cap1 has priority; when both are zero the result is 0.
            If CBool(mCONCEPTOS.Item("30").Capturado) Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    'Ingreso en dias, aguinaldo
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    'Ingreso en $$$$
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' Without a capture, Cap1 is still read as a day count, so a value preloaded there
                ' drives the amount.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The exempt ceiling is 30 times GetSalarioMinimo_, less the exemption already used
            ' this year (EX30 in mANUALES), floored at 0. Example: a minimum of 100 gives 3000;
            ' with 1000 already used, 2000 remains.
            X_TOPE = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            X_TOPE = X_TOPE - mANUALES.Item("EX30").AcumuladoAnual
            If X_TOPE < 0 Then X_TOPE = 0
            ' Continuing the example, a Total of 5000 exceeds 2000, so EX30 and Exento become
            ' 2000. PGR2 and Gravado get 3000.
            If mCONCEPTOS.Item("30").Total > X_TOPE Then
                mCONCEPTOS.Item("EX30").Total = X_TOPE
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = X_TOPE
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' At or under the ceiling, the whole amount is exempt and PGR2 receives 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    'PTU Pago
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim X_TOPE As Double
        Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPER As CLS_PERIODO = mPERIODO
        Try
            With mCONCEPTOS
                ' A concept that is not captured keeps its existing Total. A captured one with all
                ' captures zero is reset to 0.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then .Item("31").Total = .Item("31").Cap1 Else If .Item("31").Cap2 <> 0 Then .Item("31").Total = .Item("31").Cap2 Else If .Item("31").Cap3 <> 0 Then .Item("31").Total = .Item("31").Cap3 Else .Item("31").Total = 0
                End If
                ' Unlike the year-end bonus, the ceiling here is 15 times GetSalarioMinimo_ with
                ' no annual amount subtracted. Example: a minimum of 100 gives 1500, so a Total of
                ' 2000 yields EX31 1500 and PGR3 += 500.
                X_TOPE = GetSalarioMinimo_(mTRA, mPER) * 15
                If .Item("31").Total > X_TOPE Then
                    mCONCEPTOS.Item("EX31").Total = X_TOPE
                    '******PGR3 suman al mismo concepto
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = X_TOPE
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' Within the ceiling, everything is exempt and PGR3 grows by 0.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    'PTU Compensacion
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    ' Cap3 is a direct amount and overrides the rest. Otherwise Total = Cap1 ×
                    ' Cap2, for example 10 × 250 = 2500. When not captured, the previous Total is
                    ' kept.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                '******31A suman al mismo concepto
                .Item("PGR2").Total += .Item("31A").Total
                ' The full Total goes to PGR2 and is treated as fully taxable.
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    'Gratificacion Retiro
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Only Cap1 then Cap2 are considered, and Cap3 is ignored. A captured concept with
                ' both zero gets 0.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' The full Total feeds PGR2 whether or not the concept was captured.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    '***************************************************************************************************************************
    '***************************************************************************************************************************
    '***************************************************************************************************************************
    '///PREMIO PUNTUALIDAD
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mSALARIO_MINIMO As Double
        Try
            mSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("40")
                ' A capture is taken as the final amount in Cap1.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' CategoriaFactor "C" selects the PremioPuntualidadCp rate and anything else
                    ' selects the Sp rate. Total = SueldoDiario × rate × DVIG days, for example
                    ' 200 × 0.1 × 15 = 300. DVIG must already be computed.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadCp * mCONCEPTOS.Item("DVIG").Total)
                    Else
                        .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp * mCONCEPTOS.Item("DVIG").Total)
                    End If
                End If
                ' Fully taxable. Unlike the earlier perceptions, no PGR accumulator is updated
                ' here.
                .Exento = 0 'CALCULO IMSS
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    '****PREMIO ASISTENCIA
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mSALARIO_MINIMO As Double
        Try
            mSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("41")
                ' Same structure as the punctuality premium, using the PremioAsistenciaCp and
                ' PremioAsistenciaSp rates.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaCp * mCONCEPTOS.Item("DVIG").Total)
                    Else
                        .Total = (mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * mCONCEPTOS.Item("DVIG").Total)
                    End If
                End If
                ' Fully taxable, with no group accumulator touched.
                .Exento = 0 'CALCULO IMSS
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    '****FONDO AHORRO 
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        Dim X_BASE, X_BASE_GRAVADOS, X_BASE_EXENTOS, X_IMPORTE As Double
        Try
            'Inicializa Variables
            X_BASE_EXENTOS = 0
            X_BASE_GRAVADOS = 0

            With mPERIODO
                Dim uma, DiasPeriodosPorcAhorro As Double
                With mTRABAJADOR

                    uma = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                    ' The per-period ceiling is uma × 30.4166 × 10 × 0.13, then halved. Example:
                    ' uma 100 gives 3954.158, halved to 1977.079. This limit is applied at the end
                    ' to both captured and computed amounts.
                    DiasPeriodosPorcAhorro = uma * 30.4166 * 10 * 0.13
                    DiasPeriodosPorcAhorro = DiasPeriodosPorcAhorro / 2
                    Dim QZc As Integer = mPERIODO.Dias

                    ' A captured value in Cap1 is taken as the amount; with Cap1 zero the amount
                    ' is 0.
                    If mCONCEPTOS.Item("42").Capturado Then
                        If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            X_IMPORTE = mCONCEPTOS.Item("42").Total
                        Else
                            X_IMPORTE = 0
                            mCONCEPTOS.Item("42").Total = X_IMPORTE
                        End If
                        ' In calculation mode "F", a concept not marked IsFiniquito is wiped:
                        ' captures and Total go to 0 and Capturado becomes False, so later runs
                        ' compute it instead of reading a capture.
                        If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                            X_IMPORTE = 0
                            mCONCEPTOS.Item("42").Cap1 = X_IMPORTE
                            mCONCEPTOS.Item("42").Cap2 = X_IMPORTE
                            mCONCEPTOS.Item("42").Cap3 = X_IMPORTE
                            mCONCEPTOS.Item("42").Total = X_IMPORTE
                            mCONCEPTOS.Item("42").Capturado = False
                        End If
                        'Calculo
                        mCONCEPTOS.Item("42").Exento = X_IMPORTE
                        mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                    Else
                        'no pagaran Fondo ahorro
                        If .ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & .ClaveDepartamento.Trim & ",") > 0 Then GoTo ____SALIR
                        ' Same exclusion test against the NoPagaFondoPuesto list for the worker's
                        ' position.
                        If .ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & .ClavePuesto.Trim & ",") > 0 Then GoTo ____SALIR
                        '************
                        '*******************************************************************************************
                        'Calculo del fondo de ahorro Dias Salario Nominal > 0 -Dias_Faltas -Dias Pendientes x Decision + Dias de Vacaciones
                        '*******************************************************************************************
                        'BASE
                        X_BASE = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                        X_BASE_GRAVADOS = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DDESC").Total + mCONCEPTOS.Item("SEPD").Total
                        X_BASE_EXENTOS = mCONCEPTOS.Item("DAUS").Total
                        ' Base days = DNOM + (DVAC + DIASC + DPEND + DDESC + SEPD) − DAUS, floored
                        ' at 0 on the next line. Example: DNOM 15, DVAC 2, DAUS 1 gives 16.
                        X_BASE = mCONCEPTOS.Item("DNOM").Total + (X_BASE_GRAVADOS) - X_BASE_EXENTOS
                        If X_BASE <= 0 Then X_BASE = 0 'Minimo de Dias
                        '*******************************************************************************************
                        '*******************************************************************************************
                        Dim X As Double
                        ' The first character of TipoTrabajador decides the rate: "S" uses
                        ' FondoAhorroSp, anything else uses FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            X = gPARAMS02.FondoAhorroSp
                        Else
                            X = gPARAMS02.FondoAhorroCp
                        End If
                        ' Amount = (SueldoDiario × base days + concept 14 Total) × rate. Example:
                        ' (200 × 16 + 0) × 0.13 = 416, which is under the 1977.079 ceiling from
                        ' the earlier example.
                        X_IMPORTE = (((.SueldoDiario * X_BASE) + mCONCEPTOS.Item("14").Total) * X)
                        ' Cap1 is overwritten with the computed day base, so the captures show the
                        ' days used.
                        mCONCEPTOS.Item("42").Cap1 = X_BASE
                        mCONCEPTOS.Item("42").Total = X_IMPORTE
                        If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                            X_IMPORTE = 0
                            mCONCEPTOS.Item("42").Cap1 = X_IMPORTE
                            mCONCEPTOS.Item("42").Cap2 = X_IMPORTE
                            mCONCEPTOS.Item("42").Cap3 = X_IMPORTE
                            mCONCEPTOS.Item("42").Total = X_IMPORTE
                            mCONCEPTOS.Item("42").Capturado = False
                        End If
                    End If

                End With '::TRABAJADOR
                ' The cap comes after both branches, so captured amounts are limited too.
                If X_IMPORTE > DiasPeriodosPorcAhorro Then X_IMPORTE = DiasPeriodosPorcAhorro
                mCONCEPTOS.Item("42").Total = X_IMPORTE
                ' The whole fund amount is exempt. EX42 mirrors it and is added to the shared EXEN
                ' accumulator, and Gravado ends at 0.
                mCONCEPTOS.Item("EX42").Total = X_IMPORTE
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                mCONCEPTOS.Item("42").Exento = X_IMPORTE
                mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' Target of the exclusion jumps. Reaching it skips the final assignments, so an excluded worker
' contributes nothing to EXEN.
____SALIR:
    End Function
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    ' First nonzero capture, or 0 when captured but empty. When not captured, the
                    ' previous Total is kept.
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                End If
                ' Both Exento and Gravado are set to 0 whatever the Total, and no accumulator is
                ' updated.
                .Exento = 0 'CALCULO IMSS
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    '******VALES DE GASOLINA
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Same first-nonzero capture rule, fully taxable and added to PGR1.
                If .Item("43").Cap1 <> 0 Then .Item("43").Total = .Item("43").Cap1 Else If .Item("43").Cap2 <> 0 Then .Item("43").Total = .Item("43").Cap2 Else If .Item("43").Cap3 <> 0 Then .Item("43").Total = .Item("43").Cap3
                '******43 suman al mismo concepto
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim X_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                Else
                    ' Without a capture, the Total comes from the saldo for concept 54 when that
                    ' balance exists. If it does not exist, Total keeps its earlier value.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = 0 'CALCULO IMSS
                ' Exento and Gravado are both left at 0, and no group accumulator is touched.
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim X_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                Else
                    ' Same as the worker refund, but it reads the balance stored under 54A.
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                ' Exento and Gravado are both 0, and no accumulator is updated.
                .Exento = 0 'CALCULO IMSS
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' This writes concept "43", the same concept p_43_ValesGasolina_ fills, so whichever
            ' of the two runs later decides its Total.
            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then .Total = .Cap1 Else If .Cap2 <> 0 Then .Total = .Cap2 Else If .Cap3 <> 0 Then .Total = .Cap3 Else .Total = 0
                Else
                    ' Without a capture, the amount is the annual accumulated value of concept 54
                    ' minus half of concept 71's Total. Example: 10000 − 2000 / 2 = 9000. Exento
                    ' and Gravado are not set here.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
End Class
