' Computes payroll concept amounts for one worker in one period: double shifts, compensations, the
' Sunday premium, vacations, the vacation premium and recognitions. Each method reads the capture
' fields of one concept (Capturado, Cap1, Cap2, Cap3) from the shared concept collection and
' writes that concept's Total. It then splits Total into Exento and Gravado, adds the taxable part
' to the running PGR1 total and, for the premiums, adds the exempt part through an EX concept into
' the EXEN accumulator. Because PGR1 and EXEN are only ever incremented, each method must run once
' per calculation. The vacation premium reads the Totals of concepts 20 and 20A, so the vacation
' methods have to run first.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

''' <summary>
''' Clase que calcula FORMULAS , en esta clase se implementa la interface  I_FORMULARIO
''' las variables en comun ya son creadas
''' </summary>
''' <remarks></remarks>
Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Double shifts pay each unit in Cap1 at twice the daily wage. For example, Cap1 = 2 and
    ''' SueldoDiario = 300 give 2 × 600 = 1200. The whole amount is taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' A captured concept with a zero Cap1 forces Total to 0, which clears any value
                ' left from an earlier run. An uncaptured concept runs the formula directly, and a
                ' zero Cap1 also gives 0 there.
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' PGR1 is a running accumulator shared by all concept methods, so calling this
                ' method twice in one calculation adds the amount twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            ' Errors are only shown in a message box with the method name. Any updates made before
            ' the failure stay in the collection, and the function returns Nothing because no
            ' return value is ever assigned.
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensations take the first non-zero of Cap1, Cap2 and Cap3, in that priority, as a ready
    ''' amount. For example, Cap1 = 0, Cap2 = 500 and Cap3 = 800 give 500.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' If all three captures are zero, no branch assigns Total, so it keeps whatever
                ' value it already held, and that value is still added to PGR1 below.
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is read as a number of days and multiplied by the daily wage, while Cap2 and Cap3 are
    ''' taken as ready amounts. For example, Cap1 = 20 with SueldoDiario = 350 gives 7000. All
    ''' captures at zero leave Total unchanged.
    ''' </summary>
    Public Function p_16A_COMPENSACION_POR_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16A").Cap1 <> 0 Then
                        .Item("16A").Total = .Item("16A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("16A").Cap2 <> 0 Then
                        .Item("16A").Total = .Item("16A").Cap2
                    ElseIf .Item("16A").Cap3 <> 0 Then
                        .Item("16A").Total = .Item("16A").Cap3
                    End If
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total
                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_POR_RETIRO_() : " & ex.Message)
        End Try
    End Function

#Region "p_19_PRIMAS_DOMINICAL "
    ''' <summary>
    ''' The Sunday premium pays a share of the daily wage per Sunday and exempts up to one minimum
    ''' wage per Sunday. The exempt part is recorded in EX19 and the excess goes to PGR1. At the
    ''' end, EX19 is added to the EXEN accumulator.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mSal_Min_Graba_IMSS As Double
        Dim mNoPrimas As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Cap1 is always overwritten with the count that Get_No_Primas_ returns
                        ' for this worker, so a value typed into Cap1 never survives. Cap2 is the
                        ' only manual count that is kept.
                        mNoPrimas = Get_No_Primas_(mTRABAJADOR.Clave)
                        .Item("19").Cap1 = mNoPrimas
                        ' The concept is processed when either count is non-zero or it is marked
                        ' captured. A captured concept with both counts at zero assigns nothing
                        ' here, but it still reaches the EXEN line with EX19's current Total.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                            ' A manual Cap2 count wins over the computed Cap1 and skips the
                            ' exclusion checks below. For example, Cap2 = 3, SueldoDiario = 1000
                            ' and PrimaDominical = 0.25 give 750. With a minimum wage of 200 the
                            ' cap is 600, so Exento = 600, Gravado = 150 and PGR1 grows by 150.
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                mSal_Min_Graba_IMSS = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                ' The exempt cap scales with the number of Sundays, one minimum
                                ' wage each. When Total does not exceed the cap, the whole amount
                                ' is exempt and nothing goes to PGR1.
                                If .Item("19").Total > mSal_Min_Graba_IMSS * .Item("19").Cap2 Then
                                    .Item("EX19").Total = mSal_Min_Graba_IMSS * .Item("19").Cap2
                                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mSal_Min_Graba_IMSS * .Item("19").Cap2))
                                    .Item("19").Exento = mSal_Min_Graba_IMSS * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            Else
                                If .Item("19").Cap1 <> 0 Then
                                    ' InStr returns the 1-based position of the worker's code
                                    ' inside the parameter string, or 0 when it is absent.
                                    ' Comparing with Nothing tests for 0, so any match excludes
                                    ' the worker, even a match inside a longer code.
                                    If Not InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) = Nothing Then
                                        ' This exit, and each exit below, returns before the EXEN
                                        ' update at the end. Concepts 19 and EX19 are left holding
                                        ' whatever values they already had.
                                        Exit Function
                                    End If
                                    If Not InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) = Nothing Then
                                        Exit Function
                                    End If
                                    If Not InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) = Nothing Then
                                        Exit Function
                                    End If
                                    ' A worker whose first or second rest day is Sunday gets no
                                    ' premium through the computed count.
                                    If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                        Exit Function
                                    End If

                                    ' This uses the same formula and the same per-Sunday exempt
                                    ' cap as the Cap2 branch, but with the count from
                                    ' Get_No_Primas_.
                                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                    mSal_Min_Graba_IMSS = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                                    If .Item("19").Total > mSal_Min_Graba_IMSS * .Item("19").Cap1 Then
                                        .Item("EX19").Total = mSal_Min_Graba_IMSS * .Item("19").Cap1
                                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("19").Total - (mSal_Min_Graba_IMSS * .Item("19").Cap1))
                                        .Item("19").Exento = mSal_Min_Graba_IMSS * .Item("19").Cap1
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                End If
                            End If
                        End If

                        ' Every path that does not exit early reaches this line, including the one
                        ' where nothing above assigned EX19. In that case EXEN receives whatever
                        ' EX19 currently holds.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX19").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "VACACIONES "
    ''' <summary>
    ''' Vacations treat Cap1, Cap2 and Cap3 as day counts multiplied by the daily wage, and the
    ''' first non-zero one wins. With no capture, the day count comes from DIAS.Total. The whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTOTAL_DIAS As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only a Cap1 capture copies its day count into DIAS.Cap1. Cap2 and Cap3
                        ' leave DIAS unchanged.
                        .Item("DIAS").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    Else
                        ' With no capture and a DIAS.Total of zero or less, Total is not assigned
                        ' and keeps its previous value. For example, DIAS.Total = 6 and
                        ' SueldoDiario = 400 give 2400.
                        If .Item("DIAS").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                        End If
                    End If
                    ' The concept 21 methods read the Total of 20, so this method has to run
                    ' before the vacation premium for its amount to be included.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    '--------------- Vacaciones por finiquito
    Public Function p_20A_VACACIONES_POR_FINIQUITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Settlement vacations follow the same rules as concept 20 but write concept 20A. Cap1
        ' again copies into DIAS.Cap1, and an uncaptured concept with a DIAS.Total of zero or less
        ' leaves Total as it was.
        Dim mTOTAL_DIAS As Integer
        Dim mTexto As String
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20A").Cap3 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap3 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("DIAS").Total > 0 Then
                            .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                        End If
                    End If
                    ' This method and p_20A_VAC_NO_DISF_ both write 20A and add it to PGR1, so
                    ' running both in one calculation counts the amount twice.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VACACIONES_POR_FINIQUITO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unused vacations: a captured 20A pays Cap1 days at the daily wage, or clears Total to 0 when
    ''' Cap1 is zero. An uncaptured 20A always pays DIAS.Total days, with no check for a positive
    ''' value.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTOTAL_DIAS As Integer
        Dim mTipo As String
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        ' In the captured case DIAS.Cap1 mirrors Cap1 even when it is zero, so a
                        ' captured zero also resets DIAS.Cap1.
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' For example, DIAS.Total = 4 and SueldoDiario = 500 give 2000, which is fully
                    ' taxable below.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Prima Vacacional"
    ''' <summary>
    ''' The method to run is chosen by gPARAMS02.TipoPrimaVacacional: "P" is proportional, "A" is on
    ''' the anniversary and "C" is captured only. The comparison is exact, so any other value,
    ''' including lowercase or padded codes, leaves concept 21 untouched. mCONCEPTOSANUALES may be
    ''' Nothing, and each variant then applies the full yearly exempt ceiling.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The proportional premium applies the percentage from the seniority table to this period's
    ''' vacation pay (20 plus 20A). Its exempt part is limited by a yearly ceiling of 15 minimum
    ''' wages. Being Overridable, it can be replaced in a derived class.
    ''' </summary>
    Public Overridable Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTotalDiasVacaciones As Integer = 0
        Dim mFechaAlta As Date
        Dim mPorcentaje_Prima As Integer = 0
        Dim mSalMinGeneralXManiana As Double
        Dim mSalMinGeneralXManiana1 As Double
        Dim mAntiguedad As Integer
        Dim mNumero As Integer
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A FechaIngreso equal to the default Date (CDate(Nothing)) is treated as
                        ' unset, and FechaAlta then serves as the start of service.
                        mFechaAlta = IIf(mTRABAJADOR.FechaIngreso = CDate(Nothing), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        ' Completed years plus one: the service year in progress at the day
                        ' before the period starts.
                        mAntiguedad = fnANIOS_COMPLETOS(mFechaAlta, mPERIODO.FechaInicial.AddDays(-1)) + 1
                        ' This finds the dbTIPOSINTEGRACION row for the worker's type and
                        ' seniority year, doubling any single quotes in the type for the filter.
                        ' With no matching row, both days and percentage stay 0, so the uncaptured
                        ' premium and the Cap1 variant come out as 0.
                        Dim arrAntiguedad() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                        If arrAntiguedad.Length > 0 Then
                            mTotalDiasVacaciones = CInt(arrAntiguedad(0).Item("dias_vacaciones"))
                            mPorcentaje_Prima = CInt(arrAntiguedad(0).Item("porcentaje_prima"))
                        End If
                        ' This is the yearly exempt ceiling: a minimum wage of 200 gives 200 × 15
                        ' = 3000.
                        mSalMinGeneralXManiana = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        ' For a captured concept, Cap1 is days × daily wage × table percentage,
                        ' Cap2 is a fixed amount and Cap3 is a custom percentage of 20 plus 20A.
                        ' All three at zero clears Total.
                        If mCONCEPTOS.Item("21").Capturado = True Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * mPorcentaje_Prima / 100
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("21").Cap2
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                            Else
                                .Item("21").Total = 0
                            End If
                        Else
                            ' For example, 20.Total = 3000, 20A.Total = 0 and a percentage of 25
                            ' give 750.
                            .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (mPorcentaje_Prima)) / 100
                        End If
                        ' With annual totals, the ceiling shrinks by the exempt premium already
                        ' given this year (EX21 AcumuladoAnual), except in the period flagged as
                        ' the start of the year, where the full ceiling applies. A negative
                        ' remainder is clamped to 0.
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            Dim mx As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio = True Then
                                mSalMinGeneralXManiana1 = mSalMinGeneralXManiana
                            Else
                                mSalMinGeneralXManiana1 = (mSalMinGeneralXManiana - mx.AcumuladoAnual)
                            End If
                            If mSalMinGeneralXManiana1 < 0 Then
                                mSalMinGeneralXManiana1 = 0
                            End If
                            ' For example, a ceiling of 3000 with 2500 accumulated leaves 500, so
                            ' a Total of 750 gives Exento 500, Gravado 250 and adds 250 to PGR1. A
                            ' Total equal to the remainder takes the else branch with the same
                            ' split.
                            If ((mSalMinGeneralXManiana1) > .Item("21").Total) Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mSalMinGeneralXManiana1
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - (mSalMinGeneralXManiana1))
                                .Item("21").Exento = mSalMinGeneralXManiana1
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without annual totals the full ceiling applies on each call. The
                            ' Total > 0 test sends zero or negative totals to the fully exempt
                            ' branch.
                            If (.Item("21").Total > mSalMinGeneralXManiana And .Item("21").Total > 0) Then
                                .Item("EX21").Total = mSalMinGeneralXManiana
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - (mSalMinGeneralXManiana))
                                .Item("21").Exento = mSalMinGeneralXManiana
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        ' This method reaches the EXEN update on every path that does not fail,
                        ' unlike the anniversary and captured variants.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The anniversary premium pays the full yearly amount only in the period that contains the
    ''' worker's anniversary. Outside that period, and when not captured, concept 21 keeps its
    ''' previous values.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTotalDiasVacaciones As Integer = 0
        Dim mFechaAlta As Date
        Dim mPorcentaje_Prima As Integer = 0
        Dim mSalMinGeneralXManiana As Double
        Dim mSalMinGeneralXManiana1 As Double
        Dim mAntiguedad As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        mSalMinGeneralXManiana = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        mFechaAlta = IIf(mTRABAJADOR.FechaIngreso = CDate(Nothing), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                        ' In the captured branch Total is set, but no Exento and Gravado split and
                        ' no PGR1 or EXEN update happens in this method.
                        If mCONCEPTOS.Item("21").Capturado = True Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * mPorcentaje_Prima / 100
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100)
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If
                        Else
                            ' The anniversary date is built from the day and month of service
                            ' start with the system's current year, not the period's year, and
                            ' CDate parses it under the current culture. Service must have started
                            ' before FechaInicial, and that date must fall between FechaInicial
                            ' and FechaFinal inclusive.
                            If (mFechaAlta < mPERIODO.FechaInicial) And (mPERIODO.FechaInicial <= CDate(mFechaAlta.Day.ToString & "/" & mFechaAlta.Month.ToString & "/" & Date.Now.Year)) And (mPERIODO.FechaFinal >= CDate(mFechaAlta.Day.ToString & "/" & mFechaAlta.Month.ToString & "/" & Date.Now.Year)) Then
                                'Antigüedad del Periodo Caturado
                                mAntiguedad = (DateDiff(DateInterval.Day, mFechaAlta, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                                ' The day difference is measured to two months before the period
                                ' start and divided by 365, then truncated and incremented. For
                                ' example, 3700 days gives 10.14, which becomes 10, so seniority
                                ' year 11 is looked up.
                                mAntiguedad = Decimal.Truncate(mAntiguedad)
                                mAntiguedad = mAntiguedad + 1


                                Dim arrAntiguedad() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                                If arrAntiguedad.Length > 0 Then
                                    mTotalDiasVacaciones = CInt(arrAntiguedad(0).Item("dias_vacaciones"))
                                    mPorcentaje_Prima = CInt(arrAntiguedad(0).Item("porcentaje_prima"))
                                End If
                                ' This pays the full annual entitlement rather than a proportion.
                                ' For example, 12 days × 400 × 25% = 1200. A missing table row
                                ' gives 0.
                                mCONCEPTOS.Item("21").Total = mTotalDiasVacaciones * mTRABAJADOR.SueldoDiario * (mPorcentaje_Prima / 100)

                                ' The exempt split follows the same rules as the proportional
                                ' variant: the yearly ceiling less the accumulated EX21, clamped
                                ' to 0, or the full ceiling without annual totals.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    Dim mx As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                    If mPERIODO.IsAnioInicio = True Then
                                        mSalMinGeneralXManiana1 = mSalMinGeneralXManiana
                                    Else
                                        mSalMinGeneralXManiana1 = (mSalMinGeneralXManiana - mx.AcumuladoAnual)
                                    End If
                                    If mSalMinGeneralXManiana1 < 0 Then
                                        mSalMinGeneralXManiana1 = 0
                                    End If
                                    If ((mSalMinGeneralXManiana1) > mCONCEPTOS.Item("21").Total) Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mSalMinGeneralXManiana1
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - (mSalMinGeneralXManiana1))
                                        mCONCEPTOS.Item("21").Exento = mSalMinGeneralXManiana1
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                Else
                                    If (mCONCEPTOS.Item("21").Total > mSalMinGeneralXManiana And mCONCEPTOS.Item("21").Total > 0) Then
                                        mCONCEPTOS.Item("EX21").Total = mSalMinGeneralXManiana
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - (mSalMinGeneralXManiana))
                                        mCONCEPTOS.Item("21").Exento = mSalMinGeneralXManiana
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                    End If
                                End If

                            End If
                            ' This line is only reached in the uncaptured branch, and it also runs
                            ' outside the anniversary window, where EXEN receives EX21's existing
                            ' Total.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured premium acts only when concept 21 is captured and uses a fixed 25% instead of
    ''' the table percentage. Cap1 and Cap3 are both read as days, and Cap2 is a fixed amount.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mSalMinGeneralXManiana As Double
        Dim mSalMinGeneralXManiana1 As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        mSalMinGeneralXManiana = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        If mCONCEPTOS.Item("21").Capturado = True Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then
                                ' For example, Cap1 = 10 and SueldoDiario = 400 give 10 × 400 ×
                                ' 0.25 = 1000. With all three captures at zero, Total keeps its
                                ' previous value.
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * mTRABAJADOR.SueldoDiario * 0.25
                            End If
                            ' The exempt split matches the other variants. Because the split and
                            ' the EXEN update sit inside the captured branch, an uncaptured
                            ' concept leaves 21, EX21, PGR1 and EXEN untouched.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim mx As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio = True Then
                                    mSalMinGeneralXManiana1 = mSalMinGeneralXManiana
                                Else
                                    mSalMinGeneralXManiana1 = (mSalMinGeneralXManiana - mx.AcumuladoAnual)
                                End If
                                If mSalMinGeneralXManiana1 < 0 Then
                                    mSalMinGeneralXManiana1 = 0
                                End If
                                If ((mSalMinGeneralXManiana1) > mCONCEPTOS.Item("21").Total) Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mSalMinGeneralXManiana1
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - (mSalMinGeneralXManiana1))
                                    mCONCEPTOS.Item("21").Exento = mSalMinGeneralXManiana1
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            Else
                                If (mCONCEPTOS.Item("21").Total > mSalMinGeneralXManiana And mCONCEPTOS.Item("21").Total > 0) Then
                                    mCONCEPTOS.Item("EX21").Total = mSalMinGeneralXManiana
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - (mSalMinGeneralXManiana))
                                    mCONCEPTOS.Item("21").Exento = mSalMinGeneralXManiana
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                End If
                            End If
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_22_RECONOCIMIENTOS_"
    ''' <summary>
    ''' Recognitions take the first non-zero of Cap1, Cap2 and Cap3 as a ready amount and treat it
    ''' as fully taxable in PGR1. All three at zero leave Total unchanged, and that old value is
    ''' still added.
    ''' </summary>
    Public Function p_22_RECONOCIMIENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22__RECONOCIMIENTOS_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
End Namespace
