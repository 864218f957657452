' Calculates payroll perceptions for one worker and one period: bonuses, aids, year-end bonus,
' profit sharing and punctuality and attendance premiums. Each method reads and writes entries of
' a shared concepts collection keyed by concept code. It sets Total either from captured values
' (Cap1, Cap2, Cap3) or from a formula. It then splits Total into Exento and Gravado and, in most
' methods, adds the taxable amount into the running accumulators PGR1 or PGR2 with +=. Because
' those accumulators are only ever increased, each method should run once per calculation.
' Concepts such as DNOM, DPEND, DVIG, DAUS and DIAST must already hold their values before the
' year-end bonus and premium methods read them. Exceptions are shown in a message box and
' swallowed, so the caller keeps any partial updates.
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms

Imports LORVAVEX_ESPIRIT.ESPIRIT.FORMULARIO
Imports LORVAVEX_ESPIRIT.ESPIRIT.TABLAS
Imports LORVAVEX.ESPIRIT.DATOS.MOD_DB_GET
Imports LORVAVEX.ESPIRIT.DATOS.MOD_DB_UPDATE
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_CALCULO



Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 27B is captured, Total takes Cap1. Otherwise the Total already held by the concept is
    ''' used as is. The full amount is added to PGR1 and treated as fully taxable. Example: Cap1 =
    ''' 500 raises PGR1 by 500 and gives Gravado = 500.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1

                .Item("PGR1").Total += .Item("27B").Total

                'EXENTO
                .Item("27B").Exento = 0

                'GRAVADO
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            ' Any exception ends the method here; it is reported to the user and not rethrown, so
            ' fields assigned before the failure stay changed.
            Windows.Forms.MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Resetting first means a concept that is not captured contributes zero to PGR1
                ' instead of a value left from an earlier pass.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1

                ' The sum builds on whatever PGR1 already holds, so running this twice in one
                ' calculation counts the amount twice.
                .Item("PGR1").Total += .Item("27D").Total

                'EXENTO
                .Item("27D").Exento = 0

                'GRAVADO
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same reset, take Cap1 if captured, add to PGR1, fully taxable sequence, applied
    ''' to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1

                .Item("PGR1").Total += .Item("27E").Total

                'EXENTO
                .Item("27E").Exento = 0

                'GRAVADO
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same sequence for concept 28: zero unless captured, then wholly added to PGR1 as taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1

                .Item("PGR1").Total += .Item("28").Total

                'EXENTO
                .Item("28").Exento = 0

                'GRAVADO
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same sequence for concept 29, driven by the Capturado flag and Cap1 only.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1

                .Item("PGR1").Total += .Item("29").Total

                'EXENTO
                .Item("29").Exento = 0

                'GRAVADO
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same sequence for concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1

                .Item("PGR1").Total += .Item("29B").Total

                'EXENTO
                .Item("29B").Exento = 0

                'GRAVADO
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores the Capturado flag and takes the first nonzero of Cap1, Cap2, Cap3. Example: Cap1 =
    ''' 0, Cap2 = 250, Cap3 = 400 gives Total = 250. If all three are zero, Total is not reset and
    ''' keeps its prior value, which is then still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                'PERCEPCIONES GRABABLES
                .Item("PGR1").Total += .Item("29").Total

                'EXENTO
                .Item("29").Exento = 0

                'GRAVADO
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable so a derived class can replace it. When captured, Cap1 is read as a number of
    ''' days paid at SueldoDiario, Cap2 as a fixed amount, and neither gives zero. When not
    ''' captured, Cap1 times SueldoDiario is always used. The exemption is reduced by what EX30 has
    ''' accumulated for the year in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'EVALUAR CAPTURADO
            If mCONCEPTOS("30").Capturado Then
                ' Example: Cap1 = 15 and SueldoDiario = 400 give Total = 6000; Cap2 is only looked
                ' at when Cap1 is zero.
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                'REALIZAR CALCULO
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Obtener el valor de UMA o salario mínimo
            Dim exentoAer As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The annual exemption is 30 daily units of UMA or minimum wage. Equal string forms
            ' mean the cap is used up exactly. Otherwise the accumulated annual exempt is
            ' subtracted. Example: a base of 100 gives a cap of 3000; with 1000 accumulated, 2000
            ' remains.
            If CStr(exentoAer) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                exentoAer = 0
            Else
                exentoAer = exentoAer - mANUALES("EX30").AcumuladoAnual
            End If
            ' Clamps an overused cap to zero. Example: 3000 - 3500 = -500 becomes 0, so the whole
            ' bonus turns taxable.
            exentoAer = IIf(exentoAer <= 0, 0, exentoAer)
            'DEFINIR EXENTO Y GRAVABLE
            If mCONCEPTOS("30").Total > exentoAer Then
                ' Total above the remaining exemption: EX30 gets the remaining amount and the
                ' excess goes to PGR2. Example: Total 6000 with 2000 remaining gives EX30 = 2000,
                ' PGR2 + 4000, Gravado = 4000.
                mCONCEPTOS("EX30").Total = exentoAer
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = exentoAer
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' Total within the remaining exemption is wholly exempt; PGR2 grows by zero and
                ' Gravado is zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
            ' Returns Nothing on failure. On success the untyped function also falls through to
            ' the default Nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus for the payroll run. The exemption cap is 30 daily units of UMA or minimum
    ''' wage, not reduced by annual accumulation. When not captured, the amount comes from a
    ''' seniority-based days table prorated over the paid days.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' diasMes uses the month of the period's start date. It only matters for deciding the
            ' extra day in 31-day months.
            With mCONCEPTOS
                ' Obtener el valor de UMA o salario mínimo
                Dim exentoValor As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Siempre será 30 para aguinaldo
                Dim exentoAer As Double = exentoValor * 30

                ' Declarar días del mes como integer
                Dim diasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Variable para los días de antigüedad
                Dim diasAntiguedad As Integer

                ' Variable para el factor de aguinaldo
                Dim factorAguinaldo As Double

                ' Variable para días de aguinaldo
                Dim aguinaldo_dias As Integer

                ' Si capturado.. no se calcula
                If .Item("30").Capturado Then
                    ' Tomar lo capturado
                    .Item("30").Total = .Item("30").Cap1

                    ' Validar si el recibo supera el exento
                    If exentoAer > .Item("30").Total Then
                        ' Aguinaldo exento
                        .Item("30").Exento = .Item("30").Total
                        ' Captured branch: a cap above Total makes it fully exempt. Example: cap
                        ' 3000, Cap1 2000 gives Exento 2000, Gravado 0. Cap1 5000 gives Exento
                        ' 3000, Gravado 2000. A Total exactly equal to the cap goes to the other
                        ' branch with the same outcome.
                        .Item("30").Gravado = 0
                    Else
                        ' Aguinaldo exento
                        .Item("30").Exento = exentoAer
                        ' Only the part above the cap is taxable; EX30 then mirrors Exento.
                        .Item("30").Gravado = .Item("30").Total - exentoAer
                    End If

                    ' Aguinaldo exento
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    ' Día extra en meses de 31 días
                    Dim Sum_dia As Integer = 0

                    ' Validar si es Dia 31 y fallo 31 y es de confiza.. para sumar el sueldo diario
                    If diasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then Sum_dia = 1

                    ' Calcular días antigüedad
                    diasAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Sum_dia is 1 only when all of these hold: the month has 31 days, the period
                    ' category starts with Q, the period ends a month, the worker type starts with
                    ' C, and PagoConfianza is set. VB And evaluates every operand. diasAntiguedad
                    ' is completed years plus one, so the current service year is looked up.
                    Dim resultado() As DataRow

                    ' Filters the integration table by worker type key and seniority. Single
                    ' quotes in the key are doubled so the filter expression stays valid;
                    ' seniority is compared as a quoted literal.
                    resultado = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & diasAntiguedad & "'")
                    ' With no matching row, the factor stays 0, so Total becomes 0 and Cap1 is
                    ' overwritten with 0. With several matches, only the first row is used.
                    If resultado.Length > 0 Then
                        ' The column value is converted implicitly to Integer. A value that cannot
                        ' convert throws and lands in the Catch below.
                        aguinaldo_dias = resultado(0)("dias_aguinaldo")
                        ' Example: 15 bonus days give a factor of 15/365 ≈ 0.0411. The factor is
                        ' then stored into Cap1. With DNOM = 15, DPEND = 0, Sum_dia = 1 and
                        ' SueldoDiario = 400, Total ≈ 0.0411 × 16 × 400 ≈ 263.01.
                        factorAguinaldo = aguinaldo_dias / 365
                    End If

                    ' Asignar factor a capturado
                    .Item("30").Cap1 = factorAguinaldo

                    ' Se captura factor de aguinaldo y se realiza calculo
                    .Item("30").Total = factorAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + Sum_dia) * mTRABAJADOR.SueldoDiario

                    ' Validar si el recibo supera el exento
                    If exentoAer > .Item("30").Total Then
                        ' Aguinaldo exento
                        .Item("30").Exento = .Item("30").Total
                        ' Computed branch splits against the same cap as the captured branch, so a
                        ' bonus under 30 daily units is fully exempt.
                        .Item("30").Gravado = 0
                    Else
                        ' Aguinaldo exento
                        .Item("30").Exento = exentoAer
                        ' Above the cap, Gravado is the excess; EX30 then records the capped
                        ' exempt amount.
                        .Item("30").Gravado = .Item("30").Total - exentoAer
                    End If

                    ' Aguinaldo exento
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
            ' Exit Function leaves with the untyped function's default Nothing.
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' When captured, takes the first nonzero of Cap1, Cap2, Cap3, else zero. When not captured,
    ''' the existing Total is kept. The outer With blocks have no effect on .Item, which binds to
    ''' the innermost With, mCONCEPTOS.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If

                        ' Obtener el valor de UMA o salario mínimo
                        Dim exentoValor As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' The exemption is 15 daily units with no annual deduction. Example: a
                        ' base of 100 gives 1500; Total 4000 gives EX31 = 1500, PGR2 + 2500,
                        ' Gravado = 2500.
                        If .Item("31").Total > exentoValor Then
                            .Item("EX31").Total = exentoValor
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = exentoValor
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            ' At or below 15 daily units, the whole amount is exempt and PGR2
                            ' grows by zero.
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise the existing Total is kept. All of it goes to
    ''' PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 is used, else Cap2, else zero; Cap3 is never read. The amount goes to
    ''' PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
        ' Always returns Nothing, including after a caught error.
        Return Nothing
    End Function
    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2, Cap3 is used. Otherwise the premium comes
    ''' from gPARAMS02 by worker category. The daily base is UMA only when AplicaUma is exactly
    ''' "SI". The result is fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEP As CLS_CONCEPTO
            Dim formulaUma As Double
            Dim formulaSm As Double
            Dim Dnom_Apross As Double
            Dim formula_Apross As Double
            With mTRABAJADOR
                ' Obtener el valor de UMA o salario mínimo
                formulaUma = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                formulaSm = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dnom_Apross = mCONCEPTOS("DNOM").Total

                ' Ceiling for computed premiums: daily base times paid days. Example: 100 × 15 =
                ' 1500.
                formula_Apross = formulaUma * Dnom_Apross

                With mCONCEPTOS("40")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' For category C, a positive Cp gives a per-day rate: daily base × Cp ×
                        ' (DVIG − DAUS). Example: 100 × 0.1 × (15 − 2) = 130. Otherwise a positive
                        ' Cc is paid as a flat amount. If neither is positive, Total keeps its
                        ' prior value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = formulaUma * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' For other categories, Sp works like Cp. Sc is a 15-day amount
                            ' prorated by attended days. Example: Sc = 300 with 13 days gives 300
                            ' / 15 × 13 = 260.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = formulaUma * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If
                        ' The ceiling applies only to computed values; captured amounts are never
                        ' capped.
                        If .Total >= formula_Apross Then .Total = formula_Apross
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is taken directly. Otherwise diasq counts absences beyond
                ' DIAST, clamped at zero. Example: DAUS 2, DIAST 3 gives −1, which becomes 0.
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    Dim diasq As Double
                    diasq = .Item("DAUS").Total - .Item("DIAST").Total
                    diasq = IIf(diasq < 0, 0, diasq)

                    ' Fixed amounts by company and position prefix: company 001 with prefix 188
                    ' gets 300, prefix 187 gets 200, prefix 32 gets 200. Mid returns a shorter
                    ' string for short codes, so those simply fail to match.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 300
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then .Item("40B").Total = 200

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then .Item("40B").Total = 200

                    ' For those company 001 groups, any absence beyond DIAST cancels the premium,
                    ' because this check runs after the amounts are set.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If diasq > 0 Then .Item("40B").Total = 0
                    End If

                    ' Runs last, so company 005, branch 012, prefix 188 gets 100 regardless of
                    ' absences. Workers matching no rule keep the Total already held.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then .Item("40B").Total = 100
                End If

                ' Added to PGR1 and treated as fully taxable, whether captured or computed.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors the punctuality premium for concept 41. For non-C categories, though, Sc is checked
    ''' before Sp, so when both are positive the 15-day prorated amount wins.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEP As CLS_CONCEPTO
        Try
            Dim formulaUma As Double
            Dim formulaSm As Double
            Dim Dnom_Apross As Double
            Dim formula_Apross As Double
            With mTRABAJADOR
                ' Obtener el valor de UMA o salario mínimo
                formulaUma = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                formulaSm = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dnom_Apross = mCONCEPTOS("DNOM").Total

                ' Ceiling for computed values: daily base times paid days. Example: 100 × 15 =
                ' 1500.
                formula_Apross = formulaUma * Dnom_Apross

                With mCONCEPTOS("41")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Category C uses Cp as a per-day factor on attended days, DVIG − DAUS,
                        ' else Cc as a flat amount. With neither positive, Total is unchanged.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = formulaUma * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                ' Example: Sc = 450 and 14 attended days give 450 / 15 × 14 = 420.
                                ' Sp is only reached when Sc is zero or negative.
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = formulaUma * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            End If
                        End If
                        ' Caps only the computed path. Example: 420 against a ceiling of 1500
                        ' stays at 420.
                        If .Total >= formula_Apross Then .Total = formula_Apross
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
        Return Nothing
    End Function


End Class
