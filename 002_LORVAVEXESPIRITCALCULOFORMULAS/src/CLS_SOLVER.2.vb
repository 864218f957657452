' Computes earning concepts for one worker and period. Each method reads captured inputs (Cap1,
' Cap2, Cap3 and Capturado) from a keyed concept collection and writes each concept's Total,
' Exento and Gravado back into it. The methods share that collection as running state: Gravado
' parts are added to the PGR1 Total, and exempt parts reach the EXEN Total, directly for 14 and
' through EX19 or EX21 for 19 and 21. Order matters because some methods read others' results: 20
' and 20A must run before the proportional 21, and both read DVAC.Total while they may write
' DVAC.Cap1. The accumulators use +=, so PGR1, EXEN, EX19 and EX21 must hold their starting values
' before a run, and calling a method twice adds its amounts twice. Limits come from gPARAMS02,
' GetSalarioMinimo_ and the dbTIPOSINTEGRACION table.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_DB

Imports Procnasa.Variables

Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO
#Region "Propiedades"

#End Region

#Region "Cálculos"
#Region "PERCEPCIONES"

#Region "Sueldos"
    ''' <summary>
    ''' Cap1 counts days paid at SueldoDiario and Cap2 is an amount added on top. For example, Cap1
    ''' 3, SueldoDiario 200 and Cap2 50 give a Total of 650, all of it Gravado and added to PGR1.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            ' When Cap1 is zero, Total keeps whatever it held on entry and only Cap2 is added to
            ' it.
            If Not oCONCEPTOS.Item("12").Cap1 = 0 Then
                oCONCEPTOS.Item("12").Total = oCONCEPTOS.Item("12").Cap1 * oTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS.Item("12").Total += oCONCEPTOS.Item("12").Cap2
            ' PGR1 is added to, not set, so it carries the sum of every concept computed in this
            ' run.
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("12").Total

            ' No part of this concept is exempt, so Gravado equals Total.
            oCONCEPTOS.Item("12").Exento = 0
            oCONCEPTOS.Item("12").Gravado = oCONCEPTOS.Item("12").Total - oCONCEPTOS.Item("12").Exento

        Catch ex As Exception
            ' The exception is shown to the user and swallowed; the caller carries on with
            ' whatever totals were written before the failure.
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 12, applied to concept 13: Cap1 days times SueldoDiario plus the Cap2 amount,
    ''' all of it Gravado.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            If Not oCONCEPTOS.Item("13").Cap1 = 0 Then
                oCONCEPTOS.Item("13").Total = oCONCEPTOS.Item("13").Cap1 * oTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS.Item("13").Total = oCONCEPTOS.Item("13").Total + oCONCEPTOS.Item("13").Cap2
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("13").Total

            oCONCEPTOS.Item("13").Exento = 0
            oCONCEPTOS.Item("13").Gravado = oCONCEPTOS.Item("13").Total - oCONCEPTOS.Item("13").Exento

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3, in that order, becomes the Total; with Cap1 0,
    ''' Cap2 500 and Cap3 800 the Total is 500. When all three are zero, Total keeps its value on
    ''' entry and that value is still added to PGR1.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS
            If Not oCONCEPTOS.Item("13A").Cap1 = 0 Then
                oCONCEPTOS.Item("13A").Total = oCONCEPTOS.Item("13A").Cap1
            ElseIf Not oCONCEPTOS.Item("13A").Cap2 = 0 Then
                oCONCEPTOS.Item("13A").Total = oCONCEPTOS.Item("13A").Cap2
            ElseIf Not oCONCEPTOS.Item("13A").Cap3 = 0 Then
                oCONCEPTOS.Item("13A").Total = oCONCEPTOS.Item("13A").Cap3
            End If
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("13A").Total

            oCONCEPTOS.Item("13A").Exento = 0
            oCONCEPTOS.Item("13A").Gravado = oCONCEPTOS.Item("13A").Total - oCONCEPTOS.Item("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a captured amount into two parts: Cap1 is Gravado and goes to PGR1, while Cap2 is
    ''' Exento and goes straight to EXEN. With Cap1 1000 and Cap2 300 the Total is 1300, PGR1 grows
    ''' by 1000 and EXEN by 300.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ldCap1 As Double
        Dim ldCap2 As Double
        Try
            oCONCEPTOS = mCONCEPTOS

            ' The locals start at zero, so a zero capture leaves its part at zero; unlike 12 and
            ' 13, Total never keeps an earlier value here.
            If Not oCONCEPTOS.Item("14").Cap1 = 0 Then
                ldCap1 = oCONCEPTOS.Item("14").Cap1
            End If
            If Not oCONCEPTOS.Item("14").Cap2 = 0 Then
                ldCap2 = oCONCEPTOS.Item("14").Cap2
            End If

            oCONCEPTOS.Item("14").Total = ldCap1 + ldCap2

            oCONCEPTOS.Item("PGR1").Total += ldCap1
            oCONCEPTOS.Item("EXEN").Total += ldCap2
            oCONCEPTOS.Item("14").Exento = ldCap2
            oCONCEPTOS.Item("14").Gravado = ldCap1
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays Cap1 shifts at twice SueldoDiario; Cap1 2 with SueldoDiario 300 gives 1200. Both
    ''' branches yield the same product, so a zero Cap1 gives a Total of zero whether or not the
    ''' concept was captured.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("15").Capturado Then
                If Not oCONCEPTOS.Item("15").Cap1 = 0 Then
                    oCONCEPTOS.Item("15").Total = oCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    oCONCEPTOS.Item("15").Total = 0
                End If
            Else
                oCONCEPTOS.Item("15").Total = oCONCEPTOS.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("15").Total

            oCONCEPTOS.Item("15").Exento = 0
            oCONCEPTOS.Item("15").Gravado = oCONCEPTOS.Item("15").Total - oCONCEPTOS.Item("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16 follows the rule of 12 and 13: Cap1 days at SueldoDiario plus Cap2, all Gravado.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            If Not oCONCEPTOS.Item("16").Cap1 = 0 Then
                oCONCEPTOS.Item("16").Total = oCONCEPTOS.Item("16").Cap1 * oTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS.Item("16").Total = oCONCEPTOS.Item("16").Total + oCONCEPTOS.Item("16").Cap2
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("16").Total

            oCONCEPTOS.Item("16").Exento = 0
            oCONCEPTOS.Item("16").Gravado = oCONCEPTOS.Item("16").Total - oCONCEPTOS.Item("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is overwritten with Cap1, so a zero capture clears any earlier Total; the whole amount
    ''' is Gravado.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oCONCEPTOS.Item("16A").Total = oCONCEPTOS.Item("16A").Cap1
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("16A").Total

            oCONCEPTOS.Item("16A").Exento = 0
            oCONCEPTOS.Item("16A").Gravado = oCONCEPTOS.Item("16A").Total - oCONCEPTOS.Item("16A").Exento

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 16A for concept 16B: Cap1 becomes the whole Total and is all Gravado.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oCONCEPTOS.Item("16B").Total = oCONCEPTOS.Item("16B").Cap1
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("16B").Total

            oCONCEPTOS.Item("16B").Exento = 0
            oCONCEPTOS.Item("16B").Gravado = oCONCEPTOS.Item("16B").Total - oCONCEPTOS.Item("16B").Exento

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the Sunday amount into an exempt part, capped at GetSalarioMinimo_ times the day
    ''' count, and a Gravado part sent to PGR1. The exempt part is stored in EX19 and from there
    ''' reaches EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ldSalarioMinimo As Double
        Dim oPERIODO As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' A Capturado concept enters even with both counts zero, but then neither inner branch
            ' sets anything and only the EX19 addition at the end takes effect.
            If Not oCONCEPTOS.Item("19").Cap1 = 0 Or _
                Not oCONCEPTOS.Item("19").Cap2 = 0 Or _
                oCONCEPTOS.Item("19").Capturado Then
                ' Cap2 takes precedence over Cap1, and this path skips the exclusion lists that
                ' the Cap1 path checks.
                If Not oCONCEPTOS.Item("19").Cap2 = 0 Then
                    oCONCEPTOS.Item("19").Total = oCONCEPTOS.Item("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ldSalarioMinimo = CType(GetSalarioMinimo_(oTRABAJADOR, oPERIODO), Double)
                    ' With Cap2 2, SueldoDiario 400 and PrimaDominical 0.25, Total is 200; if
                    ' GetSalarioMinimo_ returns 250 the cap is 500, so all 200 is exempt. With
                    ' SueldoDiario 1200 the Total is 600, 500 becomes exempt and 100 goes to PGR1.
                    If oCONCEPTOS.Item("19").Total > ldSalarioMinimo * oCONCEPTOS.Item("19").Cap2 Then
                        'Coloco el Salario Mínimo en Exentos y el resto en Pgravado
                        oCONCEPTOS.Item("EX19").Total = ldSalarioMinimo * oCONCEPTOS.Item("19").Cap2
                        oCONCEPTOS.Item("PGR1").Total += ((oCONCEPTOS.Item("19").Total) - (ldSalarioMinimo * oCONCEPTOS.Item("19").Cap2))
                        oCONCEPTOS.Item("19").Exento = ldSalarioMinimo * oCONCEPTOS.Item("19").Cap2
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    Else
                        'Coloco el integro en exentos del 19
                        oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                        oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                    End If

                ElseIf Not oCONCEPTOS.Item("19").Cap1 = 0 Then
                    ' A blank key matches nothing, and a key matches only a whole entry of the
                    ' comma-separated exclusion list. A match exits before Total is set and
                    ' before EX19 is added to EXEN. The lists are checked only on the Cap1 path,
                    ' and Cap2 is paid regardless.
                    If oTRABAJADOR.TipoTrabajador.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") & ",", "," & oTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        Exit Function
                    ElseIf oTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") & ",", "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        Exit Function
                    ElseIf oTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") & ",", "," & oTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        Exit Function
                    Else
                        ' Same calculation as the Cap2 path, with Cap1 as the count of days.
                        oCONCEPTOS.Item("19").Total = oCONCEPTOS.Item("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ldSalarioMinimo = CType(GetSalarioMinimo_(oTRABAJADOR, oPERIODO), Double)
                        ' A Total exactly equal to the cap takes the else branch and is entirely
                        ' exempt, as on the Cap2 path.
                        If oCONCEPTOS.Item("19").Total > ldSalarioMinimo * oCONCEPTOS.Item("19").Cap1 Then
                            'Coloco el Salario Mínimo en Exentos y el resto en Pgravado
                            oCONCEPTOS.Item("EX19").Total = ldSalarioMinimo * oCONCEPTOS.Item("19").Cap1
                            oCONCEPTOS.Item("PGR1").Total += ((oCONCEPTOS.Item("19").Total) - (ldSalarioMinimo * oCONCEPTOS.Item("19").Cap1))
                            oCONCEPTOS.Item("19").Exento = ldSalarioMinimo * oCONCEPTOS.Item("19").Cap1
                            oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                        Else
                            'Coloco el integro en exentos del 19
                            oCONCEPTOS.Item("EX19").Total = oCONCEPTOS.Item("19").Total
                            oCONCEPTOS.Item("19").Exento = oCONCEPTOS.Item("19").Total
                            oCONCEPTOS.Item("19").Gravado = oCONCEPTOS.Item("19").Total - oCONCEPTOS.Item("19").Exento
                        End If
                    End If
                End If
            End If
            ' EX19 is added whether or not this call set it, so it must hold zero on entry when no
            ' Sunday amount applies.
            oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX19").Total

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the day count from the first nonzero of Cap1, Cap2 and Cap3, or else from DVAC.Total
    ''' when it is positive, and pays those days at SueldoDiario. For example, DVAC.Total 6 with
    ''' SueldoDiario 300 gives 1800. Concept 21 later reads this Total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            If Not oCONCEPTOS.Item("20").Cap1 = 0 Then
                oCONCEPTOS.Item("20").Total = oCONCEPTOS.Item("20").Cap1 * oTRABAJADOR.SueldoDiario
                ' Only a Cap1 capture is copied into DVAC.Cap1; Cap2 and Cap3 leave DVAC
                ' untouched.
                oCONCEPTOS.Item("DVAC").Cap1 = oCONCEPTOS.Item("20").Cap1
            ElseIf Not oCONCEPTOS.Item("20").Cap2 = 0 Then
                oCONCEPTOS.Item("20").Total = oCONCEPTOS.Item("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf Not oCONCEPTOS.Item("20").Cap3 = 0 Then
                oCONCEPTOS.Item("20").Total = oCONCEPTOS.Item("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf oCONCEPTOS.Item("DVAC").Total > 0 Then
                oCONCEPTOS.Item("20").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS.Item("DVAC").Total
            End If


            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("20").Total

            oCONCEPTOS.Item("20").Exento = 0
            oCONCEPTOS.Item("20").Gravado = oCONCEPTOS.Item("20").Total - oCONCEPTOS.Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days are paid at SueldoDiario and Cap1, even when zero, is copied to
    ''' DVAC.Cap1; otherwise the days come from DVAC.Total. Concept 21 reads this Total together
    ''' with that of 20.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("20A").Capturado Then
                If Not oCONCEPTOS.Item("20A").Cap1 = 0 Then
                    oCONCEPTOS.Item("20A").Total = oCONCEPTOS.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    oCONCEPTOS.Item("DVAC").Cap1 = oCONCEPTOS.Item("20A").Cap1
                Else
                    oCONCEPTOS.Item("20A").Total = 0
                    oCONCEPTOS.Item("DVAC").Cap1 = oCONCEPTOS.Item("20A").Cap1
                End If
            Else
                ' Without a capture, DVAC.Total supplies the days; with DVAC.Total 6 and
                ' SueldoDiario 300 the Total is 1800.
                oCONCEPTOS.Item("20A").Total = mTRABAJADOR.SueldoDiario * oCONCEPTOS.Item("DVAC").Total
            End If

            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("20A").Total

            oCONCEPTOS.Item("20A").Exento = 0
            oCONCEPTOS.Item("20A").Gravado = oCONCEPTOS.Item("20A").Total - oCONCEPTOS.Item("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Picks the calculation from gPARAMS02.TipoPrimaVacacional: P runs the proportional method and
    ''' A runs the anniversary method. The comparison is exact, so any other value, including
    ''' lowercase, changes no concept.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The exempt ceiling is fifteen times GetSalarioMinimo_. When the annual collection is
    ''' supplied, the ceiling is reduced by the EX21 amount already accumulated in the year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim ldTopePrimaVacacional As Double
        Dim oPERIODO As CLS_PERIODO
        Dim ldDisponible As Double
        Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOSANUALES = mCONCEPTOSANUALES
            ldTopePrimaVacacional = CType(GetSalarioMinimo_(oTRABAJADOR, oPERIODO) * 15, Double)
            ' A capture is read in order: Cap1 as days at a quarter of SueldoDiario, Cap2 as a
            ' fixed amount, and Cap3 as a percentage of the 20 and 20A Totals. A capture with all
            ' three zero gives zero.
            If oCONCEPTOS.Item("21").Capturado Then
                If Not oCONCEPTOS.Item("21").Cap1 = 0 Then
                    oCONCEPTOS.Item("21").Total = oCONCEPTOS.Item("21").Cap1 * oTRABAJADOR.SueldoDiario * 0.25
                ElseIf Not oCONCEPTOS.Item("21").Cap2 = 0 Then
                    oCONCEPTOS.Item("21").Total = oCONCEPTOS.Item("21").Cap2
                ElseIf Not oCONCEPTOS.Item("21").Cap3 = 0 Then 'Porcentaje Capturado
                    ' With 20 at 1800, 20A at 0 and Cap3 30, the Total is 540.
                    oCONCEPTOS.Item("21").Total = (oCONCEPTOS.Item("20").Total + oCONCEPTOS.Item("20A").Total) * (oCONCEPTOS.Item("21").Cap3 / 100)
                Else
                    oCONCEPTOS.Item("21").Total = 0
                End If
            Else
                ' The default is a quarter of the vacation pay from 20 and 20A, so those methods
                ' must run first; 1800 of vacation pay gives 450.
                oCONCEPTOS.Item("21").Total = (oCONCEPTOS.Item("20").Total + oCONCEPTOS.Item("20A").Total) * 0.25
            End If

            If Not oCONCEPTOSANUALES Is Nothing Then
                oCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
                ' When IsAnioInicio is true, the year's earlier EX21 accumulation is ignored and
                ' the whole ceiling is available.
                If oPERIODO.IsAnioInicio Then
                    ldDisponible = ldTopePrimaVacacional
                Else
                    ldDisponible = ldTopePrimaVacacional - oCONCEPTO.AcumuladoAnual
                End If
                ' Once the year's exemptions pass the ceiling, nothing more is exempt and all of
                ' this Total becomes Gravado.
                If ldDisponible < 0 Then
                    ldDisponible = 0
                End If
                ' With a ceiling of 3750 and 3500 already accumulated, 250 is available, so a
                ' Total of 450 gives EX21 250 and adds 200 to PGR1. A Total equal to the available
                ' amount takes the else branch, which still leaves Gravado at zero.
                If ldDisponible > oCONCEPTOS.Item("21").Total Then
                    oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
                    oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
                    oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                Else
                    oCONCEPTOS.Item("EX21").Total = ldDisponible
                    oCONCEPTOS.Item("PGR1").Total += ((oCONCEPTOS.Item("21").Total) - (ldDisponible))
                    oCONCEPTOS.Item("21").Exento = ldDisponible
                    oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                End If
            Else
                ' Without the annual collection, each period is checked against the full ceiling
                ' on its own.
                If (oCONCEPTOS.Item("21").Total) > ldTopePrimaVacacional And oCONCEPTOS.Item("21").Total > 0 Then
                    oCONCEPTOS.Item("EX21").Total = ldTopePrimaVacacional
                    oCONCEPTOS.Item("PGR1").Total += ((oCONCEPTOS.Item("21").Total) - (ldTopePrimaVacacional))
                    oCONCEPTOS.Item("21").Exento = ldTopePrimaVacacional
                    oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                Else
                    oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
                    oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
                    oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                End If
            End If

            ' Every path through this method reaches this line, so EX21 always feeds the EXEN
            ' total.
            oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays 21 from the table row for the worker's type and years of service, then applies the same
    ''' ceiling and EX21 split as the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Dim lintDiasPrimaVacacional As Integer = 0
        Dim lintPorcentajePrimaVacacional As Integer = 0

        Dim ldRestaProporcional As Double
        Dim ldTopePrimaVacacional As Double
        Dim oPERIODO As CLS_PERIODO
        Dim ldDisponible As Double
        Dim oCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOSANUALES = mCONCEPTOSANUALES
            ldTopePrimaVacacional = CType(GetSalarioMinimo_(oTRABAJADOR, oPERIODO) * 15, Double)
            ' A FechaIngreso equal to Date.MinValue is treated as unset, and FechaAlta is used
            ' instead.
            Dim ldFechaAlta As Date = IIf(oTRABAJADOR.FechaIngreso = Date.MinValue, oTRABAJADOR.FechaAlta, oTRABAJADOR.FechaIngreso)
            ' Pays only in the period that holds the anniversary. The hire date must fall before
            ' the period starts, and its anniversary in the period's year must lie between
            ' FechaInicial and FechaFinal. When the period spans two years and the anniversary in
            ' the year of FechaInicial falls before the period, the one in the year of FechaFinal
            ' is used. A 29 February hire date falls on 28 February in non-leap years. Outside this
            ' window the Total of 21 is left as it was.
            Dim ldAniversario As Date = ldFechaAlta.Date.AddYears(oPERIODO.FechaInicial.Year - ldFechaAlta.Year)
            If ldAniversario < oPERIODO.FechaInicial Then
                ldAniversario = ldFechaAlta.Date.AddYears(oPERIODO.FechaFinal.Year - ldFechaAlta.Year)
            End If
            If ldFechaAlta < oPERIODO.FechaInicial And oPERIODO.FechaInicial <= ldAniversario And oPERIODO.FechaFinal >= ldAniversario Then
                ' Years of service are the whole days from hire to two months before the period
                ' start, divided by 365, truncated toward zero, plus one. For example, 1100 days
                ' give 3.01, then 3, then 4.
                ldRestaProporcional = DateDiff(DateInterval.Day, ldFechaAlta, oPERIODO.FechaInicial.AddMonths(-2)) / 365
                ldRestaProporcional = Decimal.Truncate(ldRestaProporcional)
                ldRestaProporcional = ldRestaProporcional + 1
                ' The filter compares antiguedad as text with the year count written as a plain
                ' number such as 4, and CLAVE_FACTOR with the trimmed TipoTrabajador; only the
                ' first matching row is used.
                Dim dtFactores() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ldRestaProporcional & "'")
                ' With no matching row, both values stay zero and the Total of 21 becomes zero,
                ' which then falls entirely to the exempt split.
                If dtFactores.Length > 0 Then
                    lintDiasPrimaVacacional = dtFactores(0).Item("dias_vacaciones")
                    lintPorcentajePrimaVacacional = dtFactores(0).Item("porcentaje_prima")
                End If
                ' For 12 days, SueldoDiario 300 and a porcentaje_prima of 25, the Total is 900.
                oCONCEPTOS.Item("21").Total = lintDiasPrimaVacacional * oTRABAJADOR.SueldoDiario * (lintPorcentajePrimaVacacional / 100)

                ' From here the ceiling logic matches the proportional method, using the same tope
                ' of fifteen times GetSalarioMinimo_.
                If Not oCONCEPTOSANUALES Is Nothing Then
                    oCONCEPTO = oCONCEPTOSANUALES.Item("EX21")
                    If oPERIODO.IsAnioInicio Then
                        ldDisponible = ldTopePrimaVacacional
                    Else
                        ldDisponible = ldTopePrimaVacacional - oCONCEPTO.AcumuladoAnual
                    End If
                    If ldDisponible < 0 Then
                        ldDisponible = 0
                    End If
                    If ldDisponible > oCONCEPTOS.Item("21").Total Then
                        oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
                        oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
                        oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                    Else
                        oCONCEPTOS.Item("EX21").Total = ldDisponible
                        oCONCEPTOS.Item("PGR1").Total += ((oCONCEPTOS.Item("21").Total) - (ldDisponible))
                        oCONCEPTOS.Item("21").Exento = ldDisponible
                        oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                    End If
                Else
                    If (oCONCEPTOS.Item("21").Total) > ldTopePrimaVacacional And oCONCEPTOS.Item("21").Total > 0 Then
                        oCONCEPTOS.Item("EX21").Total = ldTopePrimaVacacional
                        oCONCEPTOS.Item("PGR1").Total += ((oCONCEPTOS.Item("21").Total) - (ldTopePrimaVacacional))
                        oCONCEPTOS.Item("21").Exento = ldTopePrimaVacacional
                        oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                    Else
                        oCONCEPTOS.Item("EX21").Total = oCONCEPTOS.Item("21").Total
                        oCONCEPTOS.Item("21").Exento = oCONCEPTOS.Item("21").Total
                        oCONCEPTOS.Item("21").Gravado = oCONCEPTOS.Item("21").Total - oCONCEPTOS.Item("21").Exento
                    End If
                End If
            End If
            ' EX21 is added even when the period holds no anniversary, so in that case it must be
            ' zero on entry.
            oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is computed. Nonzero Cap1 and Cap2 give Cap1 days at SueldoDiario
    ''' times Cap2 per cent; otherwise a nonzero Cap3 is taken as the amount. Cap1 6, SueldoDiario
    ''' 300 and Cap2 25 give 450. In every other case Total keeps its value on entry.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            If oCONCEPTOS.Item("21A").Capturado Then
                ' Not (A OrElse B) is true only when both Cap1 and Cap2 are nonzero, so a lone
                ' Cap1 or Cap2 falls through to Cap3.
                If Not (oCONCEPTOS.Item("21A").Cap1 = 0 OrElse oCONCEPTOS.Item("21A").Cap2 = 0) Then
                    oCONCEPTOS.Item("21A").Total = oCONCEPTOS.Item("21A").Cap1 * oTRABAJADOR.SueldoDiario * (oCONCEPTOS.Item("21A").Cap2 / 100)
                ElseIf Not oCONCEPTOS.Item("21A").Cap3 = 0 Then
                    oCONCEPTOS.Item("21A").Total = oCONCEPTOS.Item("21A").Cap3
                End If
            End If
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("21A").Total

            oCONCEPTOS.Item("21A").Exento = 0
            oCONCEPTOS.Item("21A").Gravado = oCONCEPTOS.Item("21A").Total - oCONCEPTOS.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' As in 13A, the first nonzero of Cap1, Cap2 and Cap3 is the Total, all of it Gravado; when
    ''' all are zero, Total keeps its entry value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS
            If Not oCONCEPTOS.Item("22").Cap1 = 0 Then
                oCONCEPTOS.Item("22").Total = oCONCEPTOS.Item("22").Cap1
            ElseIf Not oCONCEPTOS.Item("22").Cap2 = 0 Then
                oCONCEPTOS.Item("22").Total = oCONCEPTOS.Item("22").Cap2
            ElseIf Not oCONCEPTOS.Item("22").Cap3 = 0 Then
                oCONCEPTOS.Item("22").Total = oCONCEPTOS.Item("22").Cap3
            End If
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("22").Total

            oCONCEPTOS.Item("22").Exento = 0
            oCONCEPTOS.Item("22").Gravado = oCONCEPTOS.Item("22").Total - oCONCEPTOS.Item("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#End Region

End Class
