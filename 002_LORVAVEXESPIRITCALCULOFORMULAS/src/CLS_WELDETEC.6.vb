' Computes payroll deduction totals for one worker and one period, one method per deduction
' concept, and writes each result into that concept's Total in the concepts collection rather than
' returning it. Most methods follow one pattern: a value captured by hand (the Capturado flag with
' Cap1, or the first nonzero of Cap1, Cap2, Cap3) takes precedence, and otherwise a rule based on
' the worker's data and the global parameters in gPARAMS02 decides. Several rules read totals that
' other concepts must already hold: DVIG, DPEND, DVAC and DPXP for day counts, and concept 56 for
' the housing insurance in 56B, so those must be calculated first. Every method catches its own
' exceptions and shows them in a message box, so a failure leaves the Total with whatever value it
' had before.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

#Region " LIBERACION 35 "

#Region " DEDUCCIONES "

    ''' <summary>
    ''' Housing credit deduction, concept 56. A captured value wins; otherwise the credit type
    ''' chooses the formula: types 1 and 4 take a percentage of the integrated salary, type 2
    ''' spreads ValorCredito over 30 days per day paid, and type 3 charges a multiple of the daily
    ''' minimum wage or UMA spread over the bimester. Any other credit type leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasVigentes As Integer
        Dim siextemporaneo As Boolean
        Dim diasbimestre As Integer
        Dim diasdelperiodo As Integer
        Dim Diastrabajados As Double
        Dim SalarioMinimoDiario As Double
        Dim FaltasPeriodo As Integer
        Dim IncapacidadesPeriodo As Integer
        Dim PorcentajeCredito As Double = 0
        Dim fila() As DataRow
        Dim filtro As String
        Dim SalarioMinimoMensual As Double

        FaltasPeriodo = 0
        IncapacidadesPeriodo = 0
        siextemporaneo = False

        Try
            With mTRABAJADOR
                With mPERIODO
                    diasdelperiodo = .Dias
                End With

                diasdelperiodo = 15

                '# Dias Pagados del Sueldo
                Diastrabajados = .DiasTrabajados - mCONCEPTOS("DVAC").Total

                ' Math.Round with no mode rounds halves to the even number, so 14.5 valid days
                ' become 14 and 15.5 become 16; the integer result feeds all three credit formulas
                ' below.
                Dim DiasRedondeados As Double = Math.Round(mCONCEPTOS("DVIG").Total, 0)
                '# Dias de Ajuste
                Dim DiasxAjuste As Double = mCONCEPTOS("DVIG").Total - DiasRedondeados
                ' DiasVigentes is the rounded day count shared by the three credit formulas that
                ' follow.
                DiasVigentes = CInt(DiasRedondeados)

                ' When captured, only Cap1 matters and a zero Cap1 sets the deduction to zero;
                ' Cap2 and Cap3 are not used for this concept.
                If mCONCEPTOS("56").Capturado Then
                    If mCONCEPTOS("56").Cap1 <> 0 Then
                        mCONCEPTOS("56").Total = mCONCEPTOS("56").Cap1
                    Else
                        mCONCEPTOS("56").Total = 0
                    End If
                Else

                    'obtiene las faltas del trabajador que se esta procesando.
                    filtro = "(cve146='" & .Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                    ' Counts this worker's absence rows of types F, S, P and X between the
                    ' period's cutoff dates; in the type 2 branch below, a nonzero count switches
                    ' to the wider day base.
                    fila = gdtFALTAS.Select(filtro)
                    FaltasPeriodo = fila.Length

                    'incapacidades no factor
                    filtro = "(CLAVE_TRABAJADOR = '" & .Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                    ' Counts incapacity rows for the worker within the same cutoff dates, with the
                    ' same effect as the absence count.
                    fila = gdtINCAPACIDADES.Select(filtro)
                    IncapacidadesPeriodo = fila.Length

                    'si el credito es extemporaneo y hubo faltas antes de caer el credito entonces para el deposito
                    'no se toma en cuenta lo descontado hasta la fecha del movimiento A
                    If (.UltimoMovimiento = "A" Or .UltimoMovimiento = "R") And _
                       (.FechaUltimoMov >= mPERIODO.FechaInicial And .FechaUltimoMov <= mPERIODO.FechaFinal) Then
                        ' An "A" or "R" movement dated inside the period marks the credit as
                        ' extemporaneous, which for type 2 also forces the wider day base.
                        siextemporaneo = True
                    End If

                    'obtiene el sueldo minimo del periodo
                    If .TipoCredito = 1 Or .TipoCredito = 4 Then
                        If .FechaOtorgamiento <= "30/1/1998" Then
                            ' Credits granted on or before that date take their percentage from
                            ' the discount table, keyed by the ratio of integrated salary to the
                            ' value GetSalarioMinimo_ returns; for example, 300 over 100 gives 3
                            ' and selects the row with Rango_inferior below 3 and Rango_superior
                            ' at or above 3.
                            SalarioMinimoMensual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            Dim relacion_salariominimo As Double = .SueldoIntegrado / SalarioMinimoMensual

                            'obtiene el porcentaje del credito
                            fila = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & relacion_salariominimo & _
                                                                 " AND Rango_superior >= " & relacion_salariominimo)
                            ' If no table row matches, PorcentajeCredito stays 0 and the deduction
                            ' becomes 0. A ValorCredito of 20, 25 or 30 selects the matching
                            ' column; any other value is used directly as the percentage.
                            If fila.Length > 0 Then
                                If .ValorCredito = 20 Then
                                    PorcentajeCredito = fila(0)("20%")
                                ElseIf .ValorCredito = 25 Then
                                    PorcentajeCredito = fila(0)("25%")
                                ElseIf .ValorCredito = 30 Then
                                    PorcentajeCredito = fila(0)("30%")
                                Else
                                    PorcentajeCredito = .ValorCredito
                                End If
                            End If

                            ' Day base is valid days plus pending, vacation and DPXP days.
                            ' Example: 20 percent, integrated salary 300 and 15 days gives 20 *
                            ' (300 * 15) / 100 = 900.
                            mCONCEPTOS("56").Total = PorcentajeCredito * (.SueldoIntegrado * (DiasVigentes + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)) / 100

                        Else
                            ' Credits granted after that date use ValorCredito directly as the
                            ' percentage over the same day base.
                            mCONCEPTOS("56").Total = .ValorCredito * (.SueldoIntegrado * (DiasVigentes + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)) / 100
                        End If

                    ElseIf .TipoCredito = 2 Then
                        ' Credit granted before the period starts: a clean period (no absences, no
                        ' incapacities, not extemporaneous) uses only valid plus pending days;
                        ' otherwise vacation and DPXP days are added. Example: ValorCredito 3000
                        ' and 15 days gives 3000 / 30 * 15 = 1500.
                        If .FechaOtorgamiento < mPERIODO.FechaInicial Then
                            If FaltasPeriodo = 0 And IncapacidadesPeriodo = 0 And Not siextemporaneo Then
                                mCONCEPTOS("56").Total = (.ValorCredito / 30) * (DiasVigentes + mCONCEPTOS("DPEND").Total)
                            Else
                                mCONCEPTOS("56").Total = (.ValorCredito / 30) * (DiasVigentes + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                            End If
                        Else
                            ' Credit starting inside the period: count days from its start to the
                            ' period end, inclusive, and subtract absences and incapacities
                            ' counted from the credit start. If the start date falls outside the
                            ' period, this branch leaves Total unchanged.
                            If .FechaIniciaCredito >= mPERIODO.FechaInicial And .FechaIniciaCredito <= mPERIODO.FechaFinal Then
                                ' Example: a start on the 10th with a period ending on the 15th
                                ' gives DateDiff 5 plus 1, which is 6 days.
                                Diastrabajados = DateDiff(DateInterval.Day, .FechaIniciaCredito, mPERIODO.FechaFinal) + 1

                                'quita las faltas que hubo hasta la fecha de inicio del credito
                                FaltasPeriodo = 0
                                ' The earlier counts covered the whole period; they are recounted
                                ' from the credit start so that absences before the credit do not
                                ' reduce it.
                                IncapacidadesPeriodo = 0

                                'faltas de credito infonavit
                                filtro = "(cve146='" & .Clave & "') and (fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                fila = gdtFALTAS.Select(filtro)
                                FaltasPeriodo = fila.Length

                                'incapacidades no factor
                                filtro = "(CLAVE_TRABAJADOR = '" & .Clave & "') and (fecha>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                fila = gdtINCAPACIDADES.Select(filtro)
                                IncapacidadesPeriodo = fila.Length
                                Diastrabajados -= (IncapacidadesPeriodo + FaltasPeriodo)
                                ' Continuing the example: 6 days minus 1 absence leaves 5, and
                                ' ValorCredito 3000 gives 3000 / 30 * 5 = 500.
                                mCONCEPTOS("56").Total = (.ValorCredito / 30) * Diastrabajados
                            End If
                        End If
                    ElseIf .TipoCredito = 3 Then

                        ' IIf evaluates both arguments, then picks the daily UMA when Aplica_Uma
                        ' is "SI" and the minimum wage otherwise.
                        SalarioMinimoDiario = IIf(.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Type 3 charges ValorCredito times the daily base per month, doubled for
                        ' the bimester and spread over its days. Example: base 100, ValorCredito
                        ' 3, a 60-day bimester and 15 days give 100 * 3 * 2 / 60 * 15 = 150.
                        diasbimestre = DiasBimestre_(mPERIODO.FechaInicial)

                        'el credito se descuenta proporcional a los dias que se le depositaron
                        '2017.02.09
                        mCONCEPTOS("56").Total = SalarioMinimoDiario * .ValorCredito * 2 / diasbimestre * ( _
                                                 DiasVigentes + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)

                    End If
                End If

            End With

        Catch ex As Exception
            ' The message names the method so the failing concept can be told apart; no value is
            ' returned.
            Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    '***********************************************************************
    'DEDUCCION AJUSTE INFONAVIT
    '***********************************************************************
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first nonzero of Cap1, Cap2, Cap3 as the total without looking at Capturado;
        ' if all three are zero, Total keeps its prior value.
        Try
            With mCONCEPTOS

                If mCONCEPTOS("56A").Cap1 <> 0 Then
                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap1

                ElseIf mCONCEPTOS("56A").Cap2 <> 0 Then
                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap2

                ElseIf mCONCEPTOS("56A").Cap3 <> 0 Then
                    mCONCEPTOS("56A").Total = mCONCEPTOS("56A").Cap3
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try
    End Function

    '***********************************************************************
    'DEDUCCION SEGURO DE VIVIENDA
    '18/02/2014
    '***********************************************************************
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Housing insurance, concept 56B, charged up to the PolizaSeguroInfonavit amount per
        ' bimester, using the annual collection for the amount already charged in the current
        ' bimester.
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES

                            ' When captured, the first nonzero capture is used; if all are zero,
                            ' Cap1 (which is then zero) sets Total to 0.
                            If mCONCEPTOS("56B").Capturado Then
                                If mCONCEPTOS("56B").Cap1 <> 0 Then
                                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap1
                                ElseIf mCONCEPTOS("56B").Cap2 <> 0 Then
                                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap2
                                ElseIf mCONCEPTOS("56B").Cap3 <> 0 Then
                                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap3
                                Else
                                    'vale cero
                                    mCONCEPTOS("56B").Total = mCONCEPTOS("56B").Cap1
                                End If

                            ElseIf mCONCEPTOS("56").Total <> 0 Then

                                ' Not captured: charged only when concept 56 already has a nonzero
                                ' Total, so d_56_CREDITO_INFONAVIT_ must run first. Once the
                                ' accumulated amount reaches the policy amount, nothing more is
                                ' charged.
                                If mANUALES("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' Bimester end is checked first, so a period that both starts
                                    ' and ends a bimester charges the remaining difference.
                                    ' Example: policy 15 with 10 already charged gives 5.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("56B").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        ' At the start of a bimester the full policy amount is
                                        ' charged, whatever was accumulated.
                                        mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("56B").AcumuladoBimestral
                                    End If
                                Else
                                    mCONCEPTOS("56B").Total = 0
                                End If
                            Else

                                mCONCEPTOS("56B").Total = 0
                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " + ex.Message)
        End Try


    End Function

    '***********************************************************************
    'DEDUCCION FONACOT
    '***********************************************************************
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fondo deduction, concept 57: if captured, Cap1 is used even when it is zero. Cap2 and
        ' Cap3 apply only when the concept is not captured and Cap1 is zero; otherwise Total is
        ' unchanged.
        Try

            With mCONCEPTOS
                If (mCONCEPTOS("57").Cap1 <> 0) Or (mCONCEPTOS("57").Capturado) Then
                    mCONCEPTOS("57").Total = mCONCEPTOS("57").Cap1

                ElseIf mCONCEPTOS("57").Cap2 <> 0 Then
                    mCONCEPTOS("57").Total = mCONCEPTOS("57").Cap2

                ElseIf mCONCEPTOS("57").Cap3 <> 0 Then
                    mCONCEPTOS("57").Total = mCONCEPTOS("57").Cap3

                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_57_FONACOT_ : " + ex.Message)
        End Try
    End Function


    '***********************************************************************
    'CUOTA SINDICAL
    ' 27/ENE/2004
    '***********************************************************************
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Union dues: a captured Cap1 wins (zero gives 0). Otherwise trimmed worker types "SA" and
        ' "SB" pay the fixed CuotaSindicalMonto, and other workers keep their prior Total.
        Try

            With mCONCEPTOS

                If mCONCEPTOS("58").Capturado Then
                    If mCONCEPTOS("58").Cap1 <> 0 Then
                        mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                    Else
                        mCONCEPTOS("58").Total = 0
                    End If

                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SA" Or _
                       mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_() : " + ex.Message)
        End Try
    End Function

    '***********************************************************************
    'INSCRIPCION SINDICAL
    ' 27/ENE/2006
    '***********************************************************************
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Union enrolment, concept 58A: a captured Cap1 wins, and a zero Cap1 sets Total
                ' to 0.
                If mCONCEPTOS("58A").Capturado Then
                    If mCONCEPTOS("58A").Cap1 <> 0 Then
                        mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                    Else
                        mCONCEPTOS("58A").Total = 0
                    End If
                ElseIf (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And _
                    (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                    ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or mCONCEPTOS("DPEND").Total > 0) Then
                    ' Charged once per hire: the last movement is "A" in any case, the trimmed
                    ' worker type is SA or SB, and either that movement falls inside the period or
                    ' there are pending days in DPEND. And and Or do not short-circuit, so every
                    ' part is evaluated.
                    mCONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " + ex.Message)
        End Try
    End Function

    '      CUOTA EXTRAORDINARIA
    ' 27/ENE/2006
    Public Overridable Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("58B").Capturado Then
                    If mCONCEPTOS("58B").Cap1 <> 0 Then
                        mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                    Else
                        mCONCEPTOS("58B").Total = 0
                    End If
                ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' Any trimmed worker type starting with "S" (Mid is 1-based) gets the fixed
                    ' 2.5. This is broader than the SA/SB test used by the other union concepts.
                    mCONCEPTOS("58B").Total = 2.5
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " + ex.Message)
        End Try
    End Function


    '***********************************************************************
    'PENSION ALIMENTICIA
    '28/ABR/2009
    '***********************************************************************
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Alimony, concept 59: absences are fetched for the cutoff dates before the captured
        ' check, so the lookup runs on every call.
        Try

            Dim Faltas As Double
            Dim ftapuntualyasist As Double
            With mCONCEPTOS

                Faltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, _
                                                                        mPERIODO.FechaCorteInicial, _
                                                                        mPERIODO.FechaCorteFinal)

                ftapuntualyasist = Faltas * (0.1666)
                Dim _UMA As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Threshold is 2.4 times the daily base; a UMA of 100 gives 240.
                Dim pensionminima As Double = _UMA * 2 * 1.2

                ' DESCUENTO POR PENSION ALIMENTICIA
                If mCONCEPTOS("59").Capturado Then
                    If mCONCEPTOS("59").Cap1 <> 0 Then
                        mCONCEPTOS("59").Total = mCONCEPTOS("59").Cap1
                    Else
                        mCONCEPTOS("59").Total = 0
                    End If

                ElseIf mTRABAJADOR.SueldoDiario > pensionminima AndAlso
                        gPARAMS02.DescuentoComedor Then

                    ' Day base is valid days plus pending days, without vacation days.
                    Dim diasapagometimss As Double = mCONCEPTOS("DVIG").Total + _
                                                    mCONCEPTOS("DPEND").Total

                    ' Charges 20 percent of the daily base per day; a UMA of 100 over 15 days
                    ' gives 20 * 15 = 300.
                    mCONCEPTOS("59").Total = _
                            (_UMA * 0.2) * diasapagometimss

                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_59_ALIMENTOS_() : " + ex.Message)
        End Try
    End Function

    '***********************************************************************
    'Seguro de vida Croc
    '18/Oct/2008
    '***********************************************************************
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' If captured with all three captures at zero, Total keeps its prior value rather
                ' than being reset.
                If mCONCEPTOS("60").Capturado Then
                    If mCONCEPTOS("60").Cap1 <> 0 Then
                        mCONCEPTOS("60").Total = mCONCEPTOS("60").Cap1

                    ElseIf mCONCEPTOS("60").Cap2 <> 0 Then
                        mCONCEPTOS("60").Total = mCONCEPTOS("60").Cap2

                    ElseIf mCONCEPTOS("60").Cap3 <> 0 Then
                        mCONCEPTOS("60").Total = mCONCEPTOS("60").Cap3
                    End If
                ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SA" Or _
                       mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    ' Non-captured SA and SB workers pay the fixed SeguroVidaSindicato amount;
                    ' every other worker is set to 0.
                    mCONCEPTOS("60").Total = gPARAMS02.SeguroVidaSindicato

                Else
                    'vale cero si no pertenece al sindicato
                    mCONCEPTOS("60").Total = 0

                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_60_SEG_VIDA_CROC_() : " + ex.Message)
        End Try
    End Function

    '***********************************************************************
    'Seguro de vida Confi
    '***********************************************************************
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' First nonzero of Cap1, Cap2, Cap3 becomes Total; Capturado is not checked, and all zeros
        ' leave Total as it was.
        Try

            With mCONCEPTOS
                If mCONCEPTOS("60A").Cap1 <> 0 Then
                    mCONCEPTOS("60A").Total = mCONCEPTOS("60A").Cap1

                ElseIf mCONCEPTOS("60A").Cap2 <> 0 Then
                    mCONCEPTOS("60A").Total = mCONCEPTOS("60A").Cap2

                ElseIf mCONCEPTOS("60A").Cap3 <> 0 Then
                    mCONCEPTOS("60A").Total = mCONCEPTOS("60A").Cap3
                End If

            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " + ex.Message)
        End Try
    End Function

    '***********************************************************************
    'DEDUCCION COMPLEMENTO PTU
    '05/06/2014
    '***********************************************************************
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero capture rule; the .Item calls reach the same collection entry as
        ' mCONCEPTOS("60B").
        Try
            With mCONCEPTOS
                If mCONCEPTOS("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1

                ElseIf mCONCEPTOS("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2

                ElseIf mCONCEPTOS("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " + ex.Message)
        End Try
    End Function




#End Region

#Region " OTROS "

    '***********************************************************************
    '--->PAGO DE SUELDOS POR BANCO O CHEQUE
    '***********************************************************************
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero capture rule; the With blocks add nothing to the lookup.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If mCONCEPTOS("61").Cap1 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1

                    ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2

                    ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                    End If

                End With
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " + ex.Message)
        End Try
    End Function


    '***********************************************************************
    'DESCUENTO DE PRESTAMO DE FONDO DE AHORRO
    '***********************************************************************
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' Only Cap1 is read; a zero Cap1 resets Total to 0 whatever its earlier value, and the
            ' balances collection is not consulted.
            If mCONCEPTOS("62").Cap1 <> 0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else
                mCONCEPTOS("62").Total = 0
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    '***********************************************************************
    ' --> PRESTAMO CAJA DE AHORRO
    '***********************************************************************
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim _cSaldo As CLS_SALDOS
            Dim diferenciasaldo As Double

            ' A captured Cap1 wins, and zero gives 0. Otherwise Total and Saldo are rebuilt from
            ' every balance row of concept 63.
            If mCONCEPTOS("63").Capturado Then
                If mCONCEPTOS("63").Cap1 <> 0 Then
                    mCONCEPTOS("63").Total = mCONCEPTOS("63").Cap1
                Else
                    mCONCEPTOS("63").Total = 0
                End If

            Else
                ' Both are reset before summing, so running the method again does not double the
                ' amounts.
                mCONCEPTOS("63").Total = 0
                mCONCEPTOS("63").Saldo = 0
                If mSALDOS IsNot Nothing Then
                    For Each _cSaldo In mSALDOS
                        If _cSaldo.ClaveConcepto = "63" Then
                            ' If the balance would stay positive, the regular Descuento is
                            ' charged; otherwise the remaining Saldo is charged and the loan
                            ' closes. Example: Saldo 500 with Descuento 200 charges 200 and leaves
                            ' 300, while Saldo 150 charges 150 and leaves 0; a difference of
                            ' exactly 0 also charges the Saldo.
                            diferenciasaldo = (_cSaldo.Saldo - _cSaldo.Descuento)
                            mCONCEPTOS("63").Total += IIf(diferenciasaldo > 0, _cSaldo.Descuento, _cSaldo.Saldo)
                            ' With several loans, Total sums every charge and Saldo sums every
                            ' loan's remainder.
                            mCONCEPTOS("63").Saldo += IIf(diferenciasaldo > 0, diferenciasaldo, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " + ex.Message)
        End Try
    End Function

    '***********************************
    'Caja de Ahorro
    '***********************************
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Savings fund: sets Total only when captured, with Cap1 or 0; when not captured,
            ' Total is left untouched.
            If mCONCEPTOS("64").Capturado Then
                If mCONCEPTOS("64").Cap1 <> 0 Then
                    mCONCEPTOS("64").Total = mCONCEPTOS("64").Cap1
                Else
                    mCONCEPTOS("64").Total = 0
                End If
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " + ex.Message)
        End Try
    End Function
    '***********************************************************************
    ' --> Caja de ahorro de fin de año
    '***********************************************************************
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                ' Same rule as concept 64 for the year-end savings concept 64A, using .Item on the
                ' concepts collection.
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " + ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
