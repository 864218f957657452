' Payroll formulas that compute income concepts for one worker in one period, writing each
' concept's Total, Exento (exempt) and Gravado (taxable) into a concept collection keyed by code
' strings such as "10C", "19" or "20A". Each method reads captured inputs from the concept itself
' (Capturado, Cap1, Cap2, Cap3), the worker's daily wage and, for exemptions, a minimum wage from
' GetSalarioMinimo_ or gPARAMS02. Taxable amounts are accumulated into the shared "PGR1" concept
' and exempt amounts into "EXEN" and per-concept exempt totals such as "EX10", "EX17", "EX18" and
' "EX19", so these aggregates depend on every method running once per calculation. Order matters
' where one concept reads another: "10C" uses the Exento already set on "10", "17" and "18", and
' "20A" writes the inputs that concept "21" later sees. Results go into the collection rather than
' being returned, and any exception is shown in a message box and swallowed, leaving whatever
' values were written before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "Codigo Basado en el Libro"

#Region "Percepciones de Ingresos"
    ''' <summary>
    ''' Fixed overtime: Cap1 units are paid at double the hourly rate, taking a seven-hour day
    ''' (daily wage / 7). For example, Cap1 = 3 and a daily wage of 700 give 3 * 100 * 2 = 600.
    ''' Nothing is computed unless the concept was captured, so an uncaptured 10C keeps its earlier
    ''' Total and adds nothing to the exempt totals.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim parametro As Double, Otras_Perc_Exe_Hrs_Ext As Double
            Dim dblSueMin As Double, Min5Vec As Double, otros_exentos As Double

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        If .Item("10C").Capturado Then
                            .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                            ' Exento and Gravado are reset before the branches below, so a zero
                            ' Total leaves both at zero and skips the accumulation at the end.
                            .Item("10C").Exento = 0
                            .Item("10C").Gravado = 0
                            dblSueMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            ' The exemption ceiling is five minimum wages; with a minimum wage of
                            ' 100 the cap is 500.
                            Min5Vec = dblSueMin * 5
                            If .Item("10C").Total <> 0 Then
                                ' A worker earning no more than the minimum wage gets the whole
                                ' amount exempt, and the check on other exemptions below is
                                ' skipped.
                                If mTRABAJADOR.SueldoDiario <= dblSueMin Then
                                    .Item("10C").Exento = .Item("10C").Total
                                    .Item("10C").Gravado = 0
                                Else
                                    ' Otherwise half is exempt up to the cap: a Total of 600 gives
                                    ' 300 exempt and 300 taxable, while a Total of 1,400 with a
                                    ' cap of 500 gives 500 exempt and 900 taxable.
                                    If (.Item("10C").Total / 2) <= Min5Vec Then
                                        .Item("10C").Exento = .Item("10C").Total / 2
                                        .Item("10C").Gravado = .Item("10C").Total / 2
                                    Else
                                        .Item("10C").Exento = Min5Vec
                                        .Item("10C").Gravado = .Item("10C").Total - Min5Vec
                                    End If
                                    ' Reads the Exento of concepts 10, 17 and 18 as they stand
                                    ' when this runs, so those concepts need to be calculated
                                    ' first for the comparison to reflect the current period.
                                    otros_exentos = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                                    ' When the other concepts already use more than the
                                    ' five-minimum-wage allowance, this concept loses its
                                    ' exemption and becomes fully taxable.
                                    If otros_exentos > Min5Vec Then
                                        .Item("10C").Exento = 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    End If

                                End If
                                ' Both exempt accumulators are increased with +=, so running this
                                ' method twice in one calculation would count the exemption twice.
                                .Item("EX10").Total += .Item("10C").Exento
                                .Item("EXEN").Total += .Item("10C").Exento
                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception

            ' Every method in this class handles failure the same way: the error is shown with the
            ' method name and the calculation continues with partial values.
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Salary compensation: the captured Cap1 becomes the Total, which is fully taxable and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim w_Afecto As Double
            Dim w_Cuenta As Double

            With mTRABAJADOR
                With mCONCEPTOS

                    ' When the concept was not captured, its existing Total is kept and still
                    ' added to PGR1 below.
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
    ''' Executive compensation, only for workers whose company code is one of the five listed below;
    ''' for everyone else the Total is zeroed and nothing else changes. A nonzero captured Cap1 is
    ''' used as the amount directly; otherwise, when the concept is uncaptured or Cap3 = 1, the
    ''' amount is derived from contribution days, and the result is fully taxable.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dblTOTALpROPORCIONAL As Double = 0
            Dim dblTOTALpROPadentro As Double = 0
            Dim dblMONTOfONDOeJECUTIVO As Double
            Dim dblDIASCOTIZADOS As Double
            Dim dbldiasausentismo As Double
            Dim dblDIASPENDIENTES As Double
            Dim dbldiasDIAvIGENCIA As Double
            Dim dbldiasPROcTICO As Double
            Dim dblsdMINIMO As Double
            Dim dblgratifivACIO As Double
            Dim dblNOMINAcON13 As Double
            Dim blnNO13 As Boolean = False

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' This method takes the minimum wage from the DF parameter rather than
                        ' from GetSalarioMinimo_ used elsewhere in the class.
                        dblsdMINIMO = gPARAMS02.SalarioMinimoDf

                        Dim dblDiasPeriodo As Integer = mPERIODO.Dias

                        Dim dbl11y12 As Double
                        dbl11y12 = 0
                        ' Total is cleared up front, so the early exits below and the unlisted
                        ' companies all leave concept 13 at zero.
                        .Item("13").Total = dbl11y12

                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or _
                            mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                            If mCONCEPTOS.Item("13").Capturado Then
                                ' Cap1 is tested as a Boolean, so any nonzero captured amount is
                                ' taken as is.
                                If mCONCEPTOS.Item("13").Cap1 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    dbl11y12 = mCONCEPTOS.Item("13").Total
                                ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                                    blnNO13 = True
                                Else
                                    dbl11y12 = 0
                                    mCONCEPTOS.Item("13").Total = dbl11y12
                                End If
                            Else
                                blnNO13 = True
                            End If


                            If blnNO13 Then
                                ' The extra-data table is searched by worker key; the
                                ' COMP_EJECUTIVA column decides whether the fund is paid, and a
                                ' missing row or a null value both mean no payment.
                                Dim dr() As Data.DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                                Dim blnPAGOFONDO As Boolean = False

                                If dr.Length > 0 Then
                                    blnPAGOFONDO = IIf(Not IsDBNull(dr(0).Item("COMP_EJECUTIVA")), dr(0).Item("COMP_EJECUTIVA"), False)
                                End If

                                If blnPAGOFONDO Then

                                    ' The department and position lists are wrapped in commas with
                                    ' spaces removed, so only whole codes match: a list "A, B"
                                    ' becomes ",A,B," and matches ",A," but not ",AB,". A match
                                    ' leaves the method before Exento and Gravado are set.
                                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") > 0 Then Exit Function
                                    If mTRABAJADOR.ClavePuesto.Trim <> "" And InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") > 0 Then Exit Function

                                    dbldiasDIAvIGENCIA = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                                    dblDIASPENDIENTES = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                                    dbldiasausentismo = .Item("DAUS").Total
                                    ' Contribution days are the valid days plus vacation, DIASC
                                    ' and pending days, minus absences, plus DIASO, and are
                                    ' floored at zero.
                                    dblDIASCOTIZADOS = .Item("DVIG").Total + dblDIASPENDIENTES - dbldiasausentismo

                                    dblDIASCOTIZADOS += .Item("DIASO").Total
                                    '-------------calculo de dias cotizados-------
                                    If dblDIASCOTIZADOS <= 0 Then dblDIASCOTIZADOS = 0
                                    '--------------------------------------------------------------------------
                                    dblTOTALpROPORCIONAL = 0.13
                                    ' The cap equals minimum wage * 1.3 per contribution day; with
                                    ' a minimum wage of 100 and 15 days it is 1,950.
                                    dblMONTOfONDOeJECUTIVO = dblsdMINIMO * 10 * 30 * 0.13 / 30 * dblDIASCOTIZADOS
                                    dbl11y12 = (mTRABAJADOR.SueldoDiario * 0.13) * dblDIASCOTIZADOS
                                    ' The amount is 13% of the daily wage per day, limited by the
                                    ' cap: a daily wage of 800 over 15 days gives 1,560, which is
                                    ' kept, while 1,200 gives 2,340, which is cut to 1,950.
                                    If dbl11y12 > dblMONTOfONDOeJECUTIVO Then dbl11y12 = dblMONTOfONDOeJECUTIVO


                                    ' The calculated amount is also stored in Cap2, so it can be
                                    ' seen apart from a captured Cap1.
                                    mCONCEPTOS.Item("13").Cap2 = dbl11y12
                                    mCONCEPTOS.Item("13").Total = dbl11y12

                                End If
                            End If

                            ' Exento and Gravado are set here only for the listed companies, so
                            ' for others they keep their earlier values.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = dbl11y12

                        End If

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Second executive compensation: a captured Cap1 becomes the Total, fully taxable and added to
    ''' PGR1, and an uncaptured concept keeps its existing Total.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim w_Afecto As Double
            Dim w_Cuenta As Double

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
    ''' Rent compensation: unlike the sibling concepts, this one tests for a nonzero Cap1 rather
    ''' than the captured flag, so a captured zero keeps the previous Total.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim w_Afecto As Double
            Dim w_Cuenta As Double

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
    ''' Double shifts: Cap1 shifts are each paid at twice the daily wage, and Cap2 is added as a
    ''' direct amount. For example, 2 shifts at 400 plus a Cap2 of 100 give 1,700, fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    ' The uncaptured branch applies the same formula, so when Cap1 is zero either
                    ' path produces zero before Cap2 is added.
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
    ''' Refund concept: either Cap1 days at the daily wage or, when Cap1 is zero, the amount in
    ''' Cap2. It is fully exempt and, unlike the other income concepts here, is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
                    ' Exento is taken from Total even when the concept was not captured, so an
                    ' earlier Total becomes fully exempt.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With


        Catch ex As Exception

            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Gratification compensation: a captured Cap1 replaces the Total, and Cap2 is then always
    ''' added on top, so an uncaptured concept adds Cap2 to whatever Total it already holds.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Temporary compensation follows the same rule: Cap1 replaces the Total only when captured,
    ''' Cap2 is always added, and the result is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Union holiday pay uses the same captured-replace and Cap2-add rule as 16A and 16B, and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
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
    ''' Worked holiday: Cap1 days are paid at double the daily wage, and Cap2 is added as an amount.
    ''' Half the Total is exempt, capped at 5 minimum wages for fewer than 2 days and at 10 from 2
    ''' days on. For example, 1 day at 400 gives 800; half is 400, and with a minimum wage of 100
    ''' the cap is 500, so 400 is exempt and 400 taxable.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim dblsdminimo As Double

            With mTRABAJADOR
                With mCONCEPTOS

                    dblsdminimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("17").Cap2
                    ' The full Total goes to PGR1 here, not only the taxable part.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > (dblsdminimo * 5) Then
                            .Item("17").Exento = dblsdminimo * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If (.Item("17").Total / 2) > (dblsdminimo * 10) Then
                            .Item("17").Exento = dblsdminimo * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned rather than added to, so it always holds this concept's
                    ' exemption from the latest run.
                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With


        Catch ex As Exception

            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Worked rest day uses the same rule as the worked holiday: double pay for Cap1 days plus
    ''' Cap2, with half exempt up to 5 or 10 minimum wages depending on whether fewer than 2 days
    ''' were worked, and the exemption stored in EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim dblsdminimo As Double

            With mTRABAJADOR
                With mCONCEPTOS

                    dblsdminimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > (dblsdminimo * 5) Then
                            .Item("18").Exento = dblsdminimo * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If (.Item("18").Total / 2) > (dblsdminimo * 10) Then
                            .Item("18").Exento = dblsdminimo * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With


        Catch ex As Exception

            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sunday premium, computed only when valid days minus absences is nonzero. Cap3 takes
    ''' precedence as an explicit factor on Cap2 days, then Cap2 days at the parameter premium rate,
    ''' then Cap1 days at that rate. Exemption is one minimum wage per Sunday counted, and only the
    ''' part above that reaches PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim dblVacacionesMasGozar As Double
            Dim dblsdminimo As Double

            With mTRABAJADOR
                With mPERIODO

                    With mCONCEPTOS

                        dblVacacionesMasGozar = .Item("DVIG").Total - .Item("DAUS").Total

                        If dblVacacionesMasGozar <> 0 Then

                            ' Any nonzero Cap value makes the method compute the concept even when
                            ' the captured flag is off.
                            If (.Item("19").Cap1 <> 0) Or (.Item("19").Cap2 <> 0) Or (.Item("19").Cap3 <> 0) Or (.Item("19").Capturado) Then
                                If .Item("19").Cap3 <> 0 Then

                                    ' The amount is Cap2 days times the daily wage times the Cap3
                                    ' factor, and the exemption cap uses Cap2 as the day count.
                                    .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * .Item("19").Cap3
                                    dblsdminimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    If .Item("19").Total > (dblsdminimo * .Item("19").Cap2) Then
                                        .Item("EX19").Total = dblsdminimo * .Item("19").Cap2
                                        ' Only the excess over the exemption cap is added to PGR1;
                                        ' when the whole amount is within the cap, nothing is
                                        ' added to PGR1.
                                        .Item("PGR1").Total += .Item("19").Total - (dblsdminimo * .Item("19").Cap2)
                                        .Item("19").Exento = dblsdminimo * .Item("19").Cap2
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    Else
                                        .Item("EX19").Total = .Item("19").Total
                                        .Item("19").Exento = .Item("19").Total
                                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                    End If
                                Else
                                    If .Item("19").Cap2 <> 0 Then
                                        ' With Cap2 days and no Cap3 factor, the premium rate
                                        ' comes from the parameters; if that rate were 0.25, 2
                                        ' days at 500 would give 250, under a cap of 400 at a
                                        ' minimum wage of 200, so all 250 would be exempt.
                                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                                        dblsdminimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        If .Item("19").Total > (dblsdminimo * .Item("19").Cap2) Then
                                            .Item("EX19").Total = dblsdminimo * .Item("19").Cap2
                                            .Item("PGR1").Total += .Item("19").Total - (dblsdminimo * .Item("19").Cap2)
                                            .Item("19").Exento = dblsdminimo * .Item("19").Cap2
                                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                        Else
                                            .Item("EX19").Total = .Item("19").Total
                                            .Item("19").Exento = .Item("19").Total
                                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                        End If
                                    Else
                                        If .Item("19").Cap1 <> 0 Then

                                            ' These list lookups do not wrap the parameter in
                                            ' commas, so a code is found only when the parameter
                                            ' string itself contains it framed by commas. Each
                                            ' exit here also skips the EXEN accumulation at the
                                            ' end.
                                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then Exit Function
                                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                                            'El bono no se paga si el trabajador tiene como uno de sus días de descanso el domingo
                                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                                            ' The Cap1 path is the only one subject to the
                                            ' worker-type, department, position and Sunday-rest
                                            ' exclusions above.
                                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                                            dblsdminimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                            If .Item("19").Total > (dblsdminimo * .Item("19").Cap1) Then
                                                .Item("EX19").Total = dblsdminimo * .Item("19").Cap1
                                                .Item("PGR1").Total += .Item("19").Total - (dblsdminimo * .Item("19").Cap1)
                                                .Item("19").Exento = dblsdminimo * .Item("19").Cap1
                                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                            Else
                                                .Item("EX19").Total = .Item("19").Total
                                                .Item("19").Exento = .Item("19").Total
                                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                            End If
                                        End If

                                    End If
                                End If
                            End If

                        End If

                        ' EX19 is added to EXEN even when no branch above set it, so any value
                        ' left in EX19 from earlier is counted again.
                        .Item("EXEN").Total += .Item("EX19").Total

                    End With
                End With
            End With


        Catch ex As Exception

            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Vacation pay: a captured concept pays Cap1 days at the daily wage, or the Cap2 amount when
    ''' Cap1 is zero; an uncaptured concept pays the DVAC day count at the daily wage. The result is
    ''' fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim w_Afecto As Double
            Dim w_Cuenta As Double

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' The captured day count is copied to DVAC's Cap1, linking the
                            ' vacation days concept to what was paid here.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' With no captured value and no DVAC days, Total keeps its earlier value
                        ' and that value is still added to PGR1.
                        If (.Item("DVAC").Total > 0) Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' The days actually paid are written back to Cap1, so later readers of
                            ' concept 20 see the day count.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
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
    ''' Proportional vacation per payroll: the seniority row for the worker type gives the vacation
    ''' days, which divided by 365 give a per-day factor. That factor is paid on payroll days plus
    ''' pending days and is also handed to concept 21 by marking it captured, so 21 must be
    ''' calculated after this method. The amount is fully taxable and is not added to PGR1 or EXEN
    ''' here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim W_DiasFinMes As Integer
            Dim w_Dias As Integer
            Dim w_PrimaVac As Double
            Dim w_PorPago As Double
            Dim w_DiasVac As Integer
            Dim webart110 As Integer


            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        W_DiasFinMes = DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        webart110 = 0
                        ' One extra day is paid only when all five conditions hold: a 31-day
                        ' month, a category starting with "Q", a period flagged as month end, a
                        ' worker type starting with "C" and the PagoConfianza parameter enabled.
                        If W_DiasFinMes = 31 And Mid(.Categoria, 1, 1) = "Q" And (.IsMesFin = True) And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            webart110 = 1
                        End If

                        ' Completed years of service; one is added to look up the seniority row.
                        w_Dias = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Seniority is matched as a string, and the first matching row is used;
                        ' with no row, every value stays at zero, so both 20A and the factor
                        ' passed to 21 become zero.
                        Dim drFacINT() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & w_Dias & "'")

                        w_DiasVac = 0 : w_PorPago = 0
                        w_PrimaVac = 0

                        If drFacINT.Length > 0 Then

                            w_DiasVac = drFacINT(0).Item("dias_vacaciones")
                            w_PorPago = drFacINT(0).Item("porcentaje_prima")
                            ' For example, 12 vacation days give a factor of 12 / 365, about
                            ' 0.0329.
                            w_PrimaVac = w_DiasVac / 365
                        End If

                        ' Concept 21 is marked captured even when the factor is zero, so its own
                        ' calculation is driven by this value instead of any default.
                        mCONCEPTOS.Item("21").Cap1 = w_PrimaVac
                        mCONCEPTOS.Item("21").Capturado = True


                        mCONCEPTOS.Item("20A").Cap1 = w_PrimaVac
                        ' Continuing the example, 15 payroll days, no pending days and the extra
                        ' day give 16 days, and at a daily wage of 500 the Total is about 0.0329 *
                        ' 16 * 500 = 263.
                        mCONCEPTOS.Item("20A").Total = w_PrimaVac * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + webart110) * mTRABAJADOR.SueldoDiario

                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)

        End Try

    End Function
#End Region

#End Region 'FIN CODIGO;

End Class
End Namespace
