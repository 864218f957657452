' Payroll calculation routines that read and write the amounts of pay concepts held in a
' collection keyed by code. Each concept can carry up to three captured amounts, Cap1 to Cap3, and
' the first nonzero one usually becomes its Total. Some results depend on call order: the
' foreign-currency routine reads CHEQ, and the perception pass skips concepts whose Total is
' already set. The tax-regulation routine adds into the PGR concepts, so it accumulates across
' calls. Every routine shows any exception in a message box and returns, leaving the totals
' written before the failure. A date helper finds the most recent hiring anniversary.
Option Strict Off
Option Explicit On

Imports System.Math

Imports LORVAVEX.LOGICA.TOOLBOX.NOI
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CALDENOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, then zeroes one
    ''' payment concept: CHEQ when the pay type is TARJETA or CHEQUE, and TOTA for any other type.
    ''' The pay type is trimmed and upper-cased before comparing, so " cheque " also matches.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.ITEM("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.ITEM("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.ITEM("CHEQ").Total = 0.0#
            Else
                mCONCEPTOS.ITEM("TOTA").Total = 0.0#
            End If

        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller goes on with whatever totals
            ' were set before the failure.
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives concepts 61 and 50 from the foreign-currency concept 01A. Nothing changes unless 01A
    ''' has a nonzero captured amount.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim _TM As Double
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim CHEQUE As Double = CONCEPTOS.ITEM("50").Total
            Dim _40AP As Double

            With CONCEPTOS
                If .ITEM("01A").Cap1 <> 0 Or .ITEM("01A").Cap2 <> 0 Or .ITEM("01A").Cap3 <> 0 Then
                    If .ITEM("01A").Cap1 <> 0 Then
                        ' Cap1 is a foreign amount converted with gPARAMS02.TipoCambio, and half
                        ' of the result feeds 61. For example, Cap1 = 100 and TipoCambio = 20 give
                        ' Total = 2000 and a half of 1000. Cap3 is taken as already converted.
                        ' When only Cap2 is set, 01A keeps its Total and the half stays 0.
                        .ITEM("01A").Total = .ITEM("01A").Cap1 * gPARAMS02.TipoCambio
                        _40AP = .ITEM("01A").Total / 2
                    ElseIf .ITEM("01A").Cap3 <> 0 Then
                        .ITEM("01A").Total = .ITEM("01A").Cap3
                        _40AP = .ITEM("01A").Total / 2
                    End If

                    ' 61 takes its first nonzero captured amount. Otherwise it becomes the half of
                    ' 01A minus 65A's Total, so 1000 - 150 = 850 in the example above.
                    If .ITEM("61").Cap1 <> 0 Then
                        .ITEM("61").Total = .ITEM("61").Cap1
                    ElseIf .ITEM("61").Cap2 <> 0 Then
                        .ITEM("61").Total = .ITEM("61").Cap2
                    ElseIf .ITEM("61").Cap3 <> 0 Then
                        .ITEM("61").Total = .ITEM("61").Cap3
                    Else
                        .ITEM("61").Total = _40AP - .ITEM("65A").Total
                        ' The computed amount is written back to Cap1 and recorded as an incidence
                        ' under the worker's key. On a later run, a nonzero value here takes the
                        ' first branch, so the earlier figure is kept rather than recomputed.
                        .ITEM("61").Cap1 = .ITEM("61").Total
                        .ITEM("61").Capturado = True
                        .ITEM("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' CHEQ must already be computed. Cap1 keeps the gross amount and each run
                    ' subtracts CHEQ from it into Total.
                    If .ITEM("50").Cap1 <> 0 Then
                        .ITEM("50").Total = .ITEM("50").Cap1 - .ITEM("CHEQ").Total
                        .ITEM("50").Capturado = True
                        .ITEM("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .ITEM("50").Cap2 <> 0 Then
                        .ITEM("50").Total = .ITEM("50").Cap2
                    ElseIf .ITEM("50").Cap3 <> 0 Then
                        .ITEM("50").Total = .ITEM("50").Cap3
                    Else
                        ' With nothing captured, 50 starts from 61's Total. Continuing the
                        ' example, Cap1 = 850 and, with CHEQ = 300, Total = 550. Amounts from Cap2
                        ' or Cap3 are used without subtracting CHEQ.
                        .ITEM("50").Cap1 = .ITEM("61").Total
                        .ITEM("50").Total = .ITEM("50").Cap1 - .ITEM("CHEQ").Total
                        .ITEM("50").Capturado = True
                        .ITEM("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTO As CLS_CONCEPTO
            '--------------------------------------------------------------------------------------
            ' TOMAR DE PERCEPCIONES SOLO LAS QUE PERTENECEN A IETU PerGtoMedico
            '--------------------------------------------------------------------------------------
            For Each CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, CType(CONCEPTO, CLS_CONCEPTO).Clave.Trim) Then
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills perception concepts (type P, ignoring case and spaces) whose Total is still zero.
    ''' Concepts already given a Total by earlier routines are skipped entirely, including their
    ''' exempt and taxable parts.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                   ByVal Operacion As String)

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            '--------------------------------------------------------------------------------------
            ' APLICA TODAS AQUELLAS PERCEPCION QUE ESTAN CAPTURADAS EN NOMINA
            '--------------------------------------------------------------------------------------
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0.0# Then
                    ' An uncaptured perception with zero Total stays at zero.
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0.0#
                        End If
                    End If

                    ' Every perception handled here counts as fully taxable: Exento is cleared,
                    ' and Gravado equals Total only for ClaseCon NORMAL, otherwise 0.
                    CONCEPTO.Exento = 0.0#
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try


    End Sub
    '-------------------------------------------------------------------------------------
    ' APLICA LOS REGLAMENTOS DE IMPUESTOS REGLAMENTO = (80,86,79)
    '-------------------------------------------------------------------------------------
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Adds the concept's taxable part, Total - Exento, to PGR1, PGR2 or PGR3 for
            ' Reglamento 80, 86 or 79. Any other value changes nothing. For example, Total 1000
            ' with Exento 300 adds 700. Because it adds, the PGR totals need to start from zero
            ' and each concept must be passed once per run.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    With CType(mCONCEPTOS.ITEM("PGR1"), CLS_CONCEPTO)
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                    End With
                Case 86
                    With CType(mCONCEPTOS.ITEM("PGR2"), CLS_CONCEPTO)
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                    End With
                Case 79
                    With CType(mCONCEPTOS.ITEM("PGR3"), CLS_CONCEPTO)
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                    End With

            End Select


        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Handles every deduction (type D), whatever its current Total, unlike the perception pass.
    ''' Captured deductions are overwritten with the first nonzero captured amount. Uncaptured ones
    ''' that handle balances are computed by MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo only when
    ''' AplicaSaldos is set, and the rest keep their Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim CONCEPTO As CLS_CONCEPTO
        Try

            '--------------------------------------------------------------------------------------
            ' APLICA TODAS LAS DEDUCCIONES CON SUS SALDOS SI APLICA
            '--------------------------------------------------------------------------------------
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0.0#
                        End If
                    Else
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Deductions carry no exempt or taxable split, so both parts are cleared on
                    ' every pass.
                    CONCEPTO.Exento = 0.0#
                    CONCEPTO.Gravado = 0.0#

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns, at midnight, the latest anniversary of FechaIngreso that falls before today: this
    ''' year's date if it has passed, otherwise last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime

        Dim Mes, Dia As Integer

        Mes = Month(FechaIngreso)
        Dia = FechaIngreso.Day

        Dim CumpleEnInabil As Integer
        ' A 29 February hire date has no anniversary in a non-leap year, so 28 February is used
        ' instead.
        If Mes = 2 And Dia = 29 Then
            If Not Date.IsLeapYear(Now.Year) Then
                CumpleEnInabil = 1
            Else
                CumpleEnInabil = 0
            End If
        Else
            CumpleEnInabil = 0
        End If

        Dim FechaTentativa As String

        If CumpleEnInabil Then
            FechaTentativa = (Dia - 1) & "/" & Mes & "/" & Now.Year.ToString
        Else
            FechaTentativa = Dia & "/" & Mes & "/" & Now.Year.ToString
        End If

        ' The text is built as day/month/year and read with the current culture, so it needs a
        ' culture that reads dates day first.
        Dim FechaAniversarioTentativa As Date = Convert.ToDateTime(FechaTentativa)
        ' On the anniversary itself, less than a day has passed since that midnight, so the
        ' difference is 0. For example, a 15/3 hire checked on 15/3 returns last year's 15/3.
        Dim DiasTranscurridos As Integer = DateDiff(DateInterval.Day, FechaAniversarioTentativa, Now)

        If DiasTranscurridos > 0 Then
            Return FechaAniversarioTentativa
        Else

            Dim CumpleEnBisiesto As Integer
            If Mes = 2 And Dia = 29 Then
                If Not Date.IsLeapYear(Now.Year - 1) Then
                    CumpleEnBisiesto = 1
                Else
                    CumpleEnBisiesto = 0
                End If
            Else
                CumpleEnBisiesto = 0
            End If

            If CumpleEnBisiesto Then
                ' The subtraction binds tighter than &, so the year is decremented before joining.
                ' For example, a 29/2/2000 hire checked on 10/1/2025 finds 28/2/2025 still ahead,
                ' and 2024 is leap, so it returns 29/2/2024.
                FechaTentativa = (Dia - 1) & "/" & Mes & "/" & Now.Year - 1
            Else
                FechaTentativa = Dia & "/" & Mes & "/" & Now.Year - 1
            End If

            Return Convert.ToDateTime(FechaTentativa)

        End If

    End Function

End Class
