' Computes one payroll concept per method, reading the captured inputs Cap1 and Cap2 from items
' keyed by concept code in the concept collection and writing Total, Exento and Gravado back into
' them. Several methods also add their Total into shared accumulator items such as PGR1, DIASPA or
' an EX item, so each method must run once per calculation. Some read items that other code fills
' first, such as DVAC, DVAA, SEPVA, DNOM and DPEND. The vacation-days method marks concept 21 as
' captured, so it has to run before the vacation-premium method. Every method catches any
' exception, shows it in a message box and returns, keeping whatever it had already written; the
' function results themselves carry no value.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Inside nested With blocks only the innermost object answers a leading dot, so .Item here
    ''' reaches mCONCEPTOS, and worker fields are named through mTRABAJADOR explicitly.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Only a captured concept is recalculated; otherwise Total keeps its incoming
                    ' value and only the Exento/Gravado split below is refreshed.
                    If .Item("15").Capturado Then
                        If .Item("15").Cap1 <> 0 Then
                            ' Cap1 is a count multiplied by twice one eighth of the daily wage;
                            ' with SueldoDiario 400 and Cap1 3 this gives 400 / 8 = 50, times 2 =
                            ' 100, times 3 = 300.
                            .Item("15").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("15").Cap1
                        Else
                            ' Adding zero leaves Total as it was, so a captured concept with Cap1
                            ' of zero keeps its previous amount.
                            .Item("15").Total += 0
                        End If
                    End If
                    ' The whole amount is taxable, so Gravado always equals Total.
                    .Item("15").Exento = 0
                    .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured Cap1 is taken as the amount; only when it is zero does Cap2 supply the amount
    ''' instead, and the result is fully taxable.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    .Item("16").Exento = 0
                    ' Gravado is set straight from Total, which is the same as Total minus the
                    ' zero exempt part.
                    .Item("16").Gravado = .Item("16").Total


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim cGR As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                    cGR = IIf((cGR > 0), cGR + mCONCEPTOS.Item("SEPD").Total, cGR)
                    ' A captured positive Cap1 becomes the base amount, and a zero or negative
                    ' Cap1 resets the base to zero.
                    If .Item("16A").Capturado Then
                        If .Item("16A").Cap1 > 0 Then
                            .Item("16A").Total = .Item("16A").Cap1
                        Else
                            .Item("16A").Total = 0
                        End If
                    End If
                    '   ALMACENAR CAPTURA 2 NO DEBE EXISTIR UN N
                    If .Item("16A").Total <= 0 Then .Item("16A").Total = 0
                    ' Cap2 is added whether or not the concept is captured, after any negative
                    ' Total has been clamped to zero; for example, Cap1 500 and Cap2 100 give 600.
                    .Item("16A").Total += .Item("16A").Cap2
                    ' PGR1 is a running sum shared with other concepts, so a second call in the
                    ' same calculation would add this amount again.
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
    ''' Same flow as concept 16A but without clamping: a captured Cap1 replaces Total, Cap2 is
    ''' always added, and the result feeds PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                    '   ALMACENAR CAPTURA 2 NO DEBE EXISTIR UN N
                    .Item("16B").Total += .Item("16B").Cap2
                    ' Accumulates into the shared PGR1 total; running this method twice would
                    ' count the amount twice.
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
    ''' Same pattern as 16B for concept 17B: captured Cap1, plus Cap2, added into PGR1, with no
    ''' exempt part.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                    '   ALMACENAR CAPTURA 2 NO DEBE EXISTIR UN N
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
    ''' <summary>
    ''' Total is always recalculated as double pay for the Cap1 day count plus the Cap2 amount, and
    ''' the exempt part is half the total capped by a multiple of a daily reference amount.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim monto3 As Double
                        ' AplicaUma must equal "SI" exactly to choose UMA_Diario; any other value
                        ' uses SalarioMinimoDf as the reference for the cap.
                        monto3 = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' With Cap1 1, SueldoDiario 300 and Cap2 0, Total is 1 × 300 × 2 = 600.
                        .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2

                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0
                        ' Fewer than two captured days cap the exemption at five reference amounts
                        ' and two or more at ten; in the example, half of 600 is 300, and with a
                        ' reference of 100 the cap is 500, so Exento is 300.
                        If .Item("17").Cap1 < 2 Then
                            If (.Item("17").Total / 2) > (monto3) * 5 Then
                                .Item("17").Exento = (monto3) * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If (.Item("17").Total / 2) > (monto3) * 10 Then
                                .Item("17").Exento = (monto3) * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        ' EX17 receives the exempt amount by assignment, not accumulation, so it
                        ' mirrors this concept alone.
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
    ''' Works like concept 17 except for how Total is built: the Total formula depends on the period
    ''' category and payroll type.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim monto3 As Double
                        ' As in concept 17, only the text "SI" in AplicaUma selects UMA_Diario for
                        ' the exemption cap.
                        monto3 = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        'Servicio Social
                        If (mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina = ("3")) Then
                            ' VB's And evaluates both sides, so Categoria must not be Nothing
                            ' here; with SueldoDiario 400 and Cap1 1, this gives 400 / 8 × 6 × 2 =
                            ' 600, plus Cap2.
                            .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario / 8 * 6 * 2) + .Item("18").Cap2


                        Else
                            ' Outside that case each day is paid at a single daily wage, for
                            ' example 2 days × 400 = 800 plus Cap2.
                            .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("18").Cap2

                        End If

                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0
                        ' The exemption follows the same half-of-total rule as concept 17, capped
                        ' at five reference amounts below two days and at ten from two days up.
                        If .Item("18").Cap1 < 2 Then
                            If (.Item("18").Total / 2) > (monto3) * 5 Then
                                .Item("18").Exento = (monto3) * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If (.Item("18").Total / 2) > (monto3) * 10 Then
                                .Item("18").Exento = (monto3) * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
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
    ''' Builds Total with the same two formulas as concept 18 and adds it into PGR1, but computes no
    ''' exempt portion.
    ''' </summary>
    Public Function p_18A_DESCANSOTRABAJADOANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim monto3 As Double
                        monto3 = IIf(.Item("18A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        'Servicio Social
                        If (mPERIODO.Categoria.Trim() = "SEMANAL" And mPERIODO.TipoNomina = ("3")) Then
                            .Item("18A").Total = (.Item("18A").Cap1 * mTRABAJADOR.SueldoDiario / 8 * 6 * 2) + .Item("18A").Cap2


                        Else
                            .Item("18A").Total = (.Item("18A").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("18A").Cap2

                        End If

                        .Item("PGR1").Total += .Item("18A").Total

                        ' The whole Total goes to Gravado without the half-total exemption used by
                        ' concepts 17 and 18.
                        .Item("18A").Gravado = .Item("18A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18A_DESCANSOTRABAJADOANT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays a premium on the daily wage per day, taken from Cap2 when it is nonzero and otherwise
    ''' from Cap1, and exempts up to one reference amount per day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' If none of the three conditions holds, nothing is changed; a captured
                        ' item with both captures zero also falls through untouched.
                        If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                            ' Cap2 takes precedence and skips the exclusion checks that apply only
                            ' to the Cap1 path.
                            If .Item("19").Cap2 <> 0 Then
                                .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim monto6 As Double
                                ' Exento_UMA is a flag here, unlike AplicaUma in concepts 17 and
                                ' 18, and picks UMA_Diario or SalarioMinimoDf.
                                monto6 = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' The exempt part is the smaller of Total and the reference amount
                                ' times the day count, and EX19 always mirrors Exento.
                                If .Item("19").Total > monto6 * (.Item("19").Cap2) Then
                                    .Item("EX19").Total = monto6 * .Item("19").Cap2
                                    .Item("19").Exento = monto6 * .Item("19").Cap2
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            ElseIf .Item("19").Cap1 <> 0 Then
                                ' Each exclusion list matches only when the trimmed value appears
                                ' between commas in the parameter string; for example, a worker
                                ' type B matches ",A,B," through ",B,". InStr returns a position,
                                ' and any nonzero position counts as a match.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                    ' An excluded worker has the concept uncaptured, and the jump
                                    ' to Saliendo leaves Total, Exento and Gravado as they were.
                                    .Item("19").Capturado = False
                                    GoTo Saliendo
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    GoTo Saliendo
                                End If
                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                    .Item("19").Capturado = False
                                    GoTo Saliendo
                                End If
                                ' Workers with Sunday as either rest day are excluded in the same
                                ' way.
                                If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim() = "DOMINGO" Then


                                    .Item("19").Capturado = False
                                    GoTo Saliendo
                                End If
                                ' With Cap1 2, SueldoDiario 300 and a PrimaDominical factor of
                                ' 0.25, Total is 150; a reference of 100 gives a limit of 200, so
                                ' all 150 is exempt.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim monto5 As Double
                                monto5 = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > monto5 * .Item("19").Cap1 Then
                                    .Item("EX19").Total = monto5 * .Item("19").Cap1
                                    .Item("19").Exento = monto5 * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
' Every exclusion in the Cap1 path jumps here, still inside all the With blocks, so the method
' then ends normally.
Saliendo:
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays vacation days at the daily wage, taking the days from the capture or, when uncaptured,
    ''' from the DVAC item, and adds the result into PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A captured nonzero Cap1 is a day count, and a zero Cap1 makes Cap2 a ready
                    ' amount.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario

                            ' Copies the captured days into DVAC.Cap1 so the DVAC item reflects
                            ' the days paid.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else

                            .Item("20").Total = .Item("20").Cap2

                        End If
                    Else
                        ' When uncaptured with no positive DVAC total, Total keeps its incoming
                        ' value; otherwise, 5 days at 400 give 2000, and the days are stored back
                        ' into Cap1.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' DIASPA and PGR1 are accumulators, so DVAC.Total is added even when captured
                    ' days were used and must be computed before this call.
                    .Item("DIASPA").Total += .Item("DVAC").Total
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Mirrors the vacation method using DVAA as the day source, but adds nothing into DIASPA or
    ''' PGR1.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A captured nonzero Cap1 is paid as days at the daily wage and copied into
                    ' DVAA.Cap1; otherwise Cap2 is the amount.
                    If .Item("20F").Capturado Then
                        If .Item("20F").Cap1 <> 0 Then
                            .Item("20F").Total = .Item("20F").Cap1 * mTRABAJADOR.SueldoDiario

                            .Item("DVAA").Cap1 = .Item("20F").Cap1
                        Else

                            .Item("20F").Total = .Item("20F").Cap2

                        End If
                    Else


                        ' Uncaptured, the DVAA days are used only when positive, and Cap1 records
                        ' them.
                        If .Item("DVAA").Total > 0 Then

                            .Item("20F").Total = mTRABAJADOR.SueldoDiario * .Item("DVAA").Total
                            .Item("20F").Cap1 = .Item("DVAA").Total
                        End If
                    End If
                    .Item("20F").Exento = 0
                    .Item("20F").Gravado = .Item("20F").Total - .Item("20F").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Accrues vacation days in proportion to days worked, using the entitlement for the worker's
    ''' seniority and type, and pays them at the daily wage.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim drTIPOINTEGRACIONx() As DataRow
                        Dim vaca As Integer
                        Dim prima As Double
                        Dim dias As Double

                        Dim DIASINT As Integer
                        Dim DIASMESCALEND As Integer
                        ' The month length of the period start decides whether the extra day below
                        ' applies.
                        DIASMESCALEND = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        DIASINT = 0
                        'confianza Quincenas
                        If DIASMESCALEND = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            ' One extra day is counted for a 31-day month when the category starts
                            ' with Q, the period is month-end, the worker type starts with C and
                            ' the PagoConfianza parameter is set.
                            DIASINT = 1
                        End If

                        ' Completed years of service at FechaFinal, plus 1. A hire in December with
                        ' a period ending the next January gives cANTIG 1. This value selects the
                        ' seniority row.
                        Dim cANTIG As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Single quotes in the worker type are doubled so the DataTable.Select
                        ' filter literal stays well formed; the seniority is compared as a quoted
                        ' value.
                        drTIPOINTEGRACIONx = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & cANTIG & "'")
                        vaca = 0
                        prima = 0
                        dias = 0

                        ' Without a matching row every rate stays zero, so 20A totals zero and
                        ' concept 21 is still marked captured with Cap1 zero.
                        If drTIPOINTEGRACIONx.Length > 0 Then
                            vaca = CInt(drTIPOINTEGRACIONx(0).Item("dias_vacaciones"))
                            prima = CDbl(drTIPOINTEGRACIONx(0).Item("porcentaje_prima"))
                            ' vaca is an Integer, but VB's / operator divides in floating point,
                            ' so 12 days give about 0.0329 per day.
                            dias = vaca / 365
                        End If

                        ' This marks concept 21 as captured, with Cap1 set to the vacation days
                        ' accrued over the days worked. A later call to p_21_PRIMA_VACACIONAL_ then
                        ' takes its captured branch with these days as the day count.
                        mCONCEPTOS.Item("21").Cap1 = dias * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + DIASINT)
                        mCONCEPTOS.Item("21").Capturado = True

                        ' 20A.Cap1 stores the per-day accrual rate, not a day count.
                        mCONCEPTOS.Item("20A").Cap1 = dias

                        ' With a rate of 12/365, DNOM plus DPEND of 15 and DIASINT 1, the accrued
                        ' days are 0.526; at 400 a day the Total is about 210.41.
                        mCONCEPTOS.Item("20A").Total = dias * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + DIASINT) * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured Cap1 is taken as the amount; otherwise the SEPVA total is read as days and paid
    ''' at the daily wage.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Captured Cap1 is used as money, not multiplied by the wage.
                        If .Item("20C").Capturado Then
                            .Item("20C").Total = .Item("20C").Cap1
                        Else
                            Dim vaca As Double
                            ' SEPVA must already hold its day count; the days are kept in Cap1 so
                            ' the amount can be traced, e.g. 1 day × 400 = 400.
                            vaca = .Item("SEPVA").Total
                            .Item("20C").Cap1 = vaca
                            .Item("20C").Total = vaca * mTRABAJADOR.SueldoDiario
                        End If
                        .Item("20C").Exento = 0
                        .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured concept is calculated here; otherwise the TipoPrimaVacacional parameter chooses
    ''' the proportional, anniversary or captured method, and any other value leaves the concept
    ''' unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim monto7 As Double
            ' The exemption cap is fifteen reference amounts; with Exento_UMA set and UMA_Diario
            ' 100, it is 1500.
            monto7 = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            With mTRABAJADOR
                With mPERIODO
                    ' mCONCEPTOS is the inner With, so every leading-dot .Item below reads the
                    ' period concepts, not the annual ones.
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            ' Captured is also true when the proportional vacation method set Cap1
                            ' to accrued days before this call.
                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then
                                    ' With Cap1 6, SueldoDiario 400 and f_pvaca 25, Total is 6 ×
                                    ' 400 × 0.25 = 600.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If
                                ' EX21 is cleared first so a zero Total leaves no stale exempt
                                ' figure there; Exento and Gravado are then updated only for a
                                ' nonzero Total.
                                .Item("EX21").Total = 0
                                If .Item("21").Total <> 0 Then
                                    ' The exempt part is the lesser of Total and the cap: 600
                                    ' against 1500 exempts all 600, while 2000 would exempt 1500
                                    ' and tax 500.
                                    If monto7 > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = monto7
                                        .Item("21").Exento = monto7
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If


                            Else
                                'SE OBTIENE DE LA TABLA DE TIPOS DE INTEGRACION
                                If gPARAMS02.TipoPrimaVacacional = "P" Then
                                    ' The chosen method receives both collections and must
                                    ' calculate Total, Exento and Gravado itself.
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function


End Class
