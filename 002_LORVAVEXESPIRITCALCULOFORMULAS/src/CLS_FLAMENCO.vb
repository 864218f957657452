' Computes one worker's payroll concepts for a period, each keyed by a code in a shared concept
' collection. Each procedure reads the captured inputs (Capturado, Cap1 to Cap3), the worker's
' daily salary and sometimes a minimum wage or a stored-procedure count, and writes Total, Exento
' and Gravado on its own entry. Most also add to the shared accumulator entries PGR1, EXEN, EX17,
' EX19 or EX21. Because the collection is mutated in place, call order matters: the proportional
' vacation premium reads the totals left by concepts 20 and 20A, and concept 20 may read DIAS.
' Exceptions are shown in a message box and are not rethrown, so later procedures still run on
' partly updated entries.
#Region "Option Strict Off"
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
#End Region
Partial Public Class CLS_FLAMENCO : Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

	''' <summary>
	''' Splits the captured amount into a taxed part (Cap1) and an exempt part (Cap2); Total is
	''' their sum. Example: Cap1 500 and Cap2 200 give Total 700, add 500 to PGR1 and 200 to EXEN.
	''' The accumulators use +=, so each extra call adds again.
	''' </summary>
	Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		With mCONCEPTOS

			Dim mTotal As Double
			Dim mTotalExento As Double
			Try

                oConceptos = mCONCEPTOS

                ' When a capture is zero, the local keeps its Double default of 0, so a missing
                ' part adds nothing.
                If oConceptos("14").Cap1 <> 0 Then
                    mTotal = oConceptos("14").Cap1
                End If
                If oConceptos("14").Cap2 <> 0 Then
                    mTotalExento = oConceptos("14").Cap2
                End If

                oConceptos("14").Total = mTotal + mTotalExento
                oConceptos("PGR1").Total += mTotal
                oConceptos("EXEN").Total += mTotalExento
                oConceptos("14").Exento = mTotalExento
                oConceptos("14").Gravado = mTotal


            Catch ex As Exception
				MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
			End Try
			Return Nothing

		End With
	End Function

	''' <summary>
	''' Pays Cap1 units at twice the daily salary. Example: Cap1 3 with SueldoDiario 250 gives 3 ×
	''' 500 = 1500. Both branches use the same formula, so a captured entry with Cap1 of 0 ends at 0
	''' either way.
	''' </summary>
	Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		With mCONCEPTOS
			Try

                oConceptos = mCONCEPTOS

                    If oConceptos("15").Capturado Then
                        If oConceptos("15").Cap1 <> 0 Then
                            oConceptos("15").Total = oConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                        Else
                            oConceptos("15").Total = 0
                        End If
                    Else
                        oConceptos("15").Total = oConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    End If
                    ' The whole amount counts as taxed and goes to PGR1, because Exento is fixed
                    ' at 0 below.
                    oConceptos("PGR1").Total += oConceptos("15").Total
                    oConceptos("15").Exento = 0
                    oConceptos("15").Gravado = oConceptos("15").Total - oConceptos("15").Exento

			Catch ex As Exception
				MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
			End Try
			Return Nothing

		End With
	End Function

	''' <summary>
	''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount. Example: Cap1 0, Cap2 800 and
	''' Cap3 100 give 800. When all three are zero, Total is not reset and keeps its earlier value.
	''' The amount is fully taxed.
	''' </summary>
	Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		With mCONCEPTOS

			Try
                oConceptos = mCONCEPTOS

                    If oConceptos("16").Cap1 <> 0 Then
                        oConceptos("16").Total = oConceptos("16").Cap1
                    Else
                        If oConceptos("16").Cap2 <> 0 Then
                            oConceptos("16").Total = oConceptos("16").Cap2
                        Else
                            If oConceptos("16").Cap3 <> 0 Then
                                oConceptos("16").Total = oConceptos("16").Cap3
                            End If
                        End If
                    End If


                    ' The amount is added to PGR1 even when it came from an earlier Total that was
                    ' not set in this call.
                    oConceptos("PGR1").Total += oConceptos("16").Total
                    oConceptos("16").Exento = 0
                    oConceptos("16").Gravado = oConceptos("16").Total - oConceptos("16").Exento

			Catch ex As Exception
				MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
			End Try
			Return Nothing

		End With
	End Function

	''' <summary>
	''' When the entry is captured, Total is Cap1 and is added to PGR1. Half of Total is exempt, up
	''' to 5 minimum wages when Cap1 is below 2 and up to 10 otherwise. Example: Cap1 3000 and
	''' SalarioMinimo 200 give half 1500 against a cap of 2000, so Exento is 1500 and Gravado is
	''' 1500. The exempt part goes to EX17, not EXEN.
	''' </summary>
	Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SalarioMinimo As Double
        With mCONCEPTOS

            Try

                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS

                            ' The minimum wage is read before any branching, so a failing lookup
                            ' ends the procedure through the Catch before anything is written.
                            SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))

                            ' An uncaptured entry keeps whatever Total it already had and adds
                            ' nothing to PGR1, but that Total still goes through the split below.
                            If .Item("17B").Capturado Then
                                .Item("17B").Total = .Item("17B").Cap1
                                .Item("PGR1").Total += .Item("17B").Total
                            End If


                            ' Both parts are reset first, so a zero Total leaves Exento and
                            ' Gravado at 0 and skips EX17.
                            .Item("17B").Exento = 0
                            .Item("17B").Gravado = 0
                            If .Item("17B").Total <> 0 Then

                                ' The test compares Cap1 itself with 2, and Cap1 is the same value
                                ' copied into Total.
                                If .Item("17B").Cap1 < 2 Then
                                    '*** La forma de calculo del festivo si solo trabaja un solo dia
                                    If .Item("17B").Total / 2 > (SalarioMinimo * 5) Then
                                        .Item("17B").Exento = (SalarioMinimo * 5)
                                    Else
                                        .Item("17B").Exento = .Item("17B").Total / 2
                                    End If


                                Else
                                    If .Item("17B").Total / 2 > (SalarioMinimo * 10) Then
                                        .Item("17B").Exento = (SalarioMinimo * 10)
                                    Else
                                        .Item("17B").Exento = .Item("17B").Total / 2

                                    End If


                                End If

                                ' EX17 accumulates, so several holiday calls in one run add up.
                                .Item("EX17").Total += .Item("17B").Exento

                                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

                            End If

                        End With
                    End With
                End With


            Catch ex As Exception
                MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " + ex.Message)
            End Try
            Return Nothing

        End With
    End Function

    ''' <summary>
    ''' Runs stored procedure sp_CAL_Get_No_Prima_ for the worker key and returns the cap1 column of
    ''' the first row, or 0 when no row comes back. On an exception it shows a message and the
    ''' function ends without a Return, so the caller gets Nothing. The Using block closes the
    ''' connection on both paths.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String) As Object

        Dim dt As New DataTable
        Dim r As DataRow
        Dim cap1 As Double

        Try


            Using Cn_SIST As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            Cn_SIST.Open()


            Dim CM As New SqlClient.SqlCommand
            CM.Connection = Cn_SIST
            ' CommandTimeout is in seconds, so 30000 allows a very long wait before failing.
            CM.CommandTimeout = 30000
            CM.CommandType = CommandType.StoredProcedure
            CM.CommandText = "sp_CAL_Get_No_Prima_"

            CM.Parameters.Add("@clave_trabajador", clave_trabajador)

            Dim da As New System.Data.SqlClient.SqlDataAdapter(CM)
            da.Fill(dt)
            ' With no rows, cap1 keeps its default of 0.
            If dt.Rows.Count > 0 Then
                cap1 = dt.Rows(0).Item("cap1")
            End If

            Return cap1
            End Using


        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Overwrites Cap1 with the count from Get_No_Primas_ on every call. A nonzero Cap2 takes
    ''' precedence and skips the exclusion lists. Total is days × SueldoDiario × PrimaDominical, and
    ''' the exempt part is capped at one minimum wage per day. Example: Cap2 2, SueldoDiario 300 and
    ''' factor 0.25 give 150; with SalarioMinimo 200 the cap is 400, so all 150 is exempt. Here EX19
    ''' is assigned, not accumulated, and nothing goes to PGR1.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim SalarioMinimo As Double
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim no_primas As Double
		With mTRABAJADOR
			With mPERIODO
				With mCONCEPTOS

					Try
						oConceptos = mCONCEPTOS

                        ' Under Option Strict Off, a Nothing result from a failed lookup converts
                        ' to 0 in the Double.
                        no_primas = Get_No_Primas_(mTRABAJADOR.Clave)
                        oConceptos("19").Cap1 = no_primas


                        ' Any nonzero capture or a Capturado flag enters; otherwise all three
                        ' fields keep their prior values.
                        If oConceptos("19").Cap1 <> 0 Or oConceptos("19").Cap2 <> 0 Or oConceptos("19").Capturado Then

                            If oConceptos("19").Cap2 <> 0 Then
                                oConceptos("19").Total = ((oConceptos("19").Cap2)) * ((mTRABAJADOR.SueldoDiario)) * (gPARAMS02.PrimaDominical)
                                SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                                If oConceptos("19").Total > (SalarioMinimo * (oConceptos("19").Cap2)) Then
                                    oConceptos("EX19").Total = ((SalarioMinimo * (oConceptos("19").Cap2)))
                                    oConceptos("19").Exento = ((SalarioMinimo * (oConceptos("19").Cap2)))
                                    oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                                Else
                                    oConceptos("EX19").Total = ((oConceptos("19").Total))
                                    oConceptos("19").Exento = ((oConceptos("19").Total))
                                    oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                                End If
                            Else
                                ' Each exclusion list is searched for the value wrapped in commas,
                                ' so a list must begin and end with a comma. For example, ",A,B,"
                                ' matches A, but "A,B" does not. A match exits with Cap1 already
                                ' overwritten and Total untouched.
                                If oConceptos("19").Cap1 <> 0 Then

                                    '*** TIPOS DE TRABAJADOR que NO PAGAN PRIMA DOMINICAL
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                        Exit Function
                                    End If
                                    '*** CLAVE DEPARTAMENTO que NO PAGAN PRIMA DOMINICAL
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                        Exit Function
                                    End If
                                    '*** CLAVE PUESTO que NO PAGAN PRIMA DOMINICAL
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                        Exit Function
                                    End If

                                    oConceptos("19").Total = ((oConceptos("19").Cap1)) * ((mTRABAJADOR.SueldoDiario)) * (gPARAMS02.PrimaDominical)
                                    SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                                    ' Example: Cap1 4, SueldoDiario 500 and factor 0.25 give Total
                                    ' 500; with SalarioMinimo 100 the cap is 400, so Exento is 400
                                    ' and Gravado is 100.
                                    If oConceptos("19").Total > (SalarioMinimo * (oConceptos("19").Cap1)) Then
                                        oConceptos("EX19").Total = ((SalarioMinimo * (oConceptos("19").Cap1)))
                                        oConceptos("19").Exento = ((SalarioMinimo * (oConceptos("19").Cap1)))
                                        oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                                    Else
                                        oConceptos("EX19").Total = ((oConceptos("19").Total))
                                        oConceptos("19").Exento = ((oConceptos("19").Total))
                                        oConceptos("19").Gravado = oConceptos("19").Total - oConceptos("19").Exento
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
                    End Try

                End With
			End With
		End With
	End Function

	''' <summary>
	''' Chooses the vacation amount in order. Cap1 days × SueldoDiario comes first, and it also
	''' copies those days into DIAS.Cap1. Next is the Cap2 amount, then DIAS.Total days ×
	''' SueldoDiario when positive. Example: Cap1 6 with SueldoDiario 300 gives 1800. Everything is
	''' taxed and added to PGR1.
	''' </summary>
	Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim i As Integer, Tipo_Sub As String
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS

		With mTRABAJADOR
			oConceptos = mCONCEPTOS

			Try


				If oConceptos("20").Cap1 <> 0 Then
					oConceptos("20").Total = ((oConceptos("20").Cap1)) * ((.SueldoDiario))
					oConceptos("DIAS").Cap1 = oConceptos("20").Cap1

				Else
					If oConceptos("20").Cap2 <> 0 Then
						oConceptos("20").Total = oConceptos("20").Cap2
					Else
						' When all inputs are zero and DIAS.Total is not positive, Total keeps its
						' earlier value, and that value is still added to PGR1.
						If oConceptos("DIAS").Total > 0 Then
							oConceptos("20").Total = ((.SueldoDiario)) * ((oConceptos("DIAS").Total))
						End If
					End If
				End If
                oConceptos("PGR1").Total += oConceptos("20").Total
                oConceptos("20").Exento = 0
                oConceptos("20").Gravado = oConceptos("20").Total - oConceptos("20").Exento

            Catch ex As Exception
				MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
			End Try

		End With
	End Function

	''' <summary>
	''' A captured entry pays Cap1 days × SueldoDiario, or 0 when Cap1 is 0, and mirrors Cap1 into
	''' DIAS.Cap1 in both cases. An uncaptured entry pays DIAS.Total days with no sign check. The
	''' amount is fully taxed and added to PGR1.
	''' </summary>
	Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim i As Integer, Tipo_Sub As String
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS

			oConceptos = mCONCEPTOS

			Try

            If oConceptos("20A").Capturado Then
                    If oConceptos("20A").Cap1 <> 0 Then
                        oConceptos("20A").Total = ((oConceptos("20A").Cap1)) * (mTRABAJADOR.SueldoDiario)
                        oConceptos("DIAS").Cap1 = oConceptos("20A").Cap1
                    Else
                        oConceptos("20A").Total = 0
                        oConceptos("DIAS").Cap1 = oConceptos("20A").Cap1
                    End If

                Else
                    oConceptos("20A").Total = (mTRABAJADOR.SueldoDiario) * (oConceptos("DIAS").Total)
                End If
                oConceptos("PGR1").Total += oConceptos("20A").Total
                oConceptos("20A").Exento = 0
                oConceptos("20A").Gravado = oConceptos("20A").Total - oConceptos("20A").Exento

            Catch ex As Exception
                MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
            End Try

	End Function

	''' <summary>
	''' Dispatches on gPARAMS02.TipoPrimaVacacional: "P" runs the proportional calculation, "A" the
	''' anniversary one and "C" the captured concept 21A. Any other value leaves every concept
	''' untouched. Only the proportional and anniversary paths use the annual collection.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim Conceptos As CLS_CONCEPTO
		With mTRABAJADOR
			With mPERIODO
				With mCONCEPTOS

					Try
						oConceptos = mCONCEPTOS
                        '*** Calculo Normal o Ajuste Tipo de trabajador
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                        End If


                    Catch ex As Exception
                        MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
                    End Try

                End With
			End With
		End With
	End Function

	''' <summary>
	''' Computes concept 21 and splits it against a yearly exempt ceiling of 15 minimum wages. The
	''' uncaptured and Cap3 paths read the totals of 20 and 20A, so this must run after
	''' p_20_VACACIONES_ and p_20A_VAC_NO_DISF_. Only the taxed excess goes to PGR1, and the exempt
	''' part always ends up in EXEN.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim oConceptosAnuales As CLS_COLLECTION_CONCEPTOS
		Dim Conceptos As CLS_CONCEPTO
		Dim i As Integer, Tipo_Sub As String
		Dim SalarioMinimo As Double
		Dim Base As Double
		With mTRABAJADOR
			With mPERIODO
				With mCONCEPTOS

					Try
						oConceptos = mCONCEPTOS
						oConceptosAnuales = mCONCEPTOSANUALES

						' SalarioMinimo here holds the 15-wage ceiling, not a single wage.
						' Example: a wage of 200 gives 3000.
						SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                        If oConceptos("21").Capturado Then
                            If oConceptos("21").Cap1 <> 0 Then
                                ' For a captured entry, Cap1 counts days at 25% of SueldoDiario.
                                ' Example: 10 days at 300 give 750.
                                oConceptos("21").Total = (oConceptos("21").Cap1) * ((mTRABAJADOR.SueldoDiario)) * 0.25
                            Else
                                If oConceptos("21").Cap2 <> 0 Then
                                    oConceptos("21").Total = oConceptos("21").Cap2
                                Else
                                    If oConceptos("21").Cap3 <> 0 Then
                                        ' Cap3 is a percentage of the vacation totals. Example: 20
                                        ' at 1800, 20A at 0 and Cap3 at 25 give 450.
                                        oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * (oConceptos("21").Cap3 / 100)
                                    Else
                                        oConceptos("21").Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' Uncaptured: a fixed 25% of the vacation pay of 20 plus 20A.
                            oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * 0.25
                        End If
                        ' With the annual collection, the ceiling is reduced by the EX21 already
                        ' accumulated this year. The first period of the year starts from the full
                        ' ceiling.
                        If oConceptosAnuales IsNot Nothing Then
                            Conceptos = oConceptosAnuales("EX21")
                            If mPERIODO.IsAnioInicio Then
                                Base = SalarioMinimo
                            Else
                                ' The two Doubles are compared as text, and equal text gives Base
                                ' 0. Otherwise Base is the remainder, and a negative value is
                                ' clamped to 0 just below. Example: ceiling 3000 and accumulated
                                ' 2500 give Base 500.
                                If SalarioMinimo.ToString = Conceptos.AcumuladoAnual.ToString Then
                                    Base = 0
                                Else
                                    Base = SalarioMinimo - Conceptos.AcumuladoAnual
                                End If
                            End If
                            If Base < 0 Then
                                Base = 0
                            End If
                            ' When the remaining ceiling exceeds Total, all of it is exempt and
                            ' PGR1 is not increased.
                            If Base > oConceptos("21").Total Then
                                oConceptos("EX21").Total = oConceptos("21").Total
                                oConceptos("21").Exento = oConceptos("21").Total
                                oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                            Else
                                ' Example: Base 500 and Total 1800 give Exento 500, Gravado 1300,
                                ' and PGR1 grows by 1300.
                                If Base > 0 Then
                                    oConceptos("EX21").Total = Base
                                    Conceptos = oConceptos("PGR1")
                                    Conceptos.Total = Conceptos.Total + (oConceptos("21").Total - Base)
                                    oConceptos("21").Exento = Base
                                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                                Else
                                    ' With the ceiling used up, 0.01 is recorded as exempt and the
                                    ' rest as Gravado; this branch adds nothing to PGR1.
                                    oConceptos("EX21").Total = 0.01
                                    oConceptos("21").Exento = 0.01
                                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                                End If
                            End If
                        Else
                            ' Without annual data, each call is capped at the full ceiling on its
                            ' own. Example: Total 4000 against 3000 gives Exento 3000 and Gravado
                            ' 1000.
                            If (oConceptos("21").Total > SalarioMinimo) And (oConceptos("21").Total > 0) Then
                                oConceptos("EX21").Total = ((SalarioMinimo))
                                oConceptos("21").Exento = ((SalarioMinimo))
                                oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                            Else
                                oConceptos("EX21").Total = ((oConceptos("21").Total))
                                oConceptos("21").Exento = ((oConceptos("21").Total))
                                oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                            End If
                        End If
                        ' EXEN gets whatever EX21 holds after the split, including the 0.01 case.
                        Conceptos = oConceptos("EXEN")
                        Conceptos.Total = Conceptos.Total + oConceptos("EX21").Total
                    Catch ex As Exception
                        MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
                    End Try

                End With
			End With
		End With
	End Function

	''' <summary>
	''' Pays concept 21 only in the period whose window holds the worker's anniversary in the period
	''' year, unless the entry is captured. The window depends on Frecuencia_PrimaVac. Seniority
	''' selects the vacation days and premium percentage from dbTIPOSINTEGRACION, falling back to
	''' the worker's own values. The exemption split matches the proportional variant, but no taxed
	''' part is added to PGR1 here.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
		Dim oConceptos As CLS_COLLECTION_CONCEPTOS
		Dim Conceptos As CLS_CONCEPTO
		Dim oConceptosAnuales As CLS_COLLECTION_CONCEPTOS
		Dim SalarioMinimo As Double
		Dim vacaciones_base As Integer = 0
		Dim prima_vacacional_base As Integer = 0
		Dim Base As Double
		Dim Encontre_Rango As Boolean = False
		Dim diferencia As Double
		Dim fecha_inicio_calculo As String
		Dim Fecha_Prima_Inicio As DateTime
		Dim Fecha_Prima_Final As DateTime
		Dim Fecha_Inicial_Trabajador As DateTime


		With mTRABAJADOR
			With mPERIODO
				With mCONCEPTOS
					Try
						oConceptos = mCONCEPTOS
						oConceptosAnuales = mCONCEPTOSANUALES
						SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)

                        ' A FechaIngreso of Date.MinValue means no ingress date, so the hire date
                        ' falls back to FechaAlta.
                        Fecha_Inicial_Trabajador = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' A 29 February hire date moves to 28 February when the period year is not
                        ' leap, so the anniversary text below forms a valid date.
                        If mPERIODO.IsBisiesto = False And Fecha_Inicial_Trabajador.Day.ToString = "29" And Fecha_Inicial_Trabajador.Month.ToString = "2" Then
                            Fecha_Inicial_Trabajador = Fecha_Inicial_Trabajador.AddDays(-1)
                        End If

                        ' This text is later parsed by CDate with the current culture, so its
                        ' day/month/year order needs a culture that reads dates day first.
                        fecha_inicio_calculo = Fecha_Inicial_Trabajador.Day.ToString + "/" + Fecha_Inicial_Trabajador.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim

                        ' "PA" uses the period's own dates as the window and always accepts it.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            Fecha_Prima_Inicio = mPERIODO.FechaInicial
                            Fecha_Prima_Final = mPERIODO.FechaFinal
                            Encontre_Rango = True
                        End If
                        ' "IM" and "FM" use the whole MesAcumula month, from day 1 to Dias_Mes.
                        ' The window is accepted only in the period flagged as month start ("IM")
                        ' or month end ("FM"). Any other frequency leaves Encontre_Rango False, so
                        ' nothing is computed.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            Fecha_Prima_Inicio = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                            Fecha_Prima_Final = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                            If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                Encontre_Rango = True
                            End If

                            If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                Encontre_Rango = True
                            End If
                        End If

                        ' These worker values are the fallback when no table row matches the
                        ' seniority.
                        vacaciones_base = mTRABAJADOR.f_vaca
                        prima_vacacional_base = mTRABAJADOR.f_pvaca

                        ' A captured entry takes Cap2 as the amount and skips the anniversary
                        ' window check.
                        If oConceptos("21").Capturado Then
                            oConceptos("21").Total = oConceptos("21").Cap2
                        Else
                            ' The worker must be hired before the window starts, and the
                            ' anniversary must fall within the window. Example: hire 15/3/2018,
                            ' Ejercicio 2024 and a "PA" period from 11/3/2024 to 17/3/2024 contain
                            ' 15/3/2024, so the premium is paid.
                            If Encontre_Rango = True And Fecha_Inicial_Trabajador < Fecha_Prima_Inicio And Fecha_Prima_Inicio <= CDate(fecha_inicio_calculo) And Fecha_Prima_Final >= CDate(fecha_inicio_calculo) Then

                                ' Years are counted up to two months before the period start, then
                                ' truncated and increased by 1. Example: 15/3/2018 to 11/1/2024 is
                                ' 2128 days; 2128 / 365 = 5.83, truncated to 5, gives 6.
                                diferencia = DateDiff(DateInterval.Day, Fecha_Inicial_Trabajador, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                                diferencia = Decimal.Truncate(diferencia)
                                diferencia = diferencia + 1

                                ' The filter compares CLAVE_FACTOR and antiguedad as quoted text.
                                ' Only the first matching row is used, and with no match the
                                ' worker defaults stay.
                                Dim dias_vacaciones() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & diferencia & "'")
                                If dias_vacaciones.Length > 0 Then
                                    vacaciones_base = CInt(dias_vacaciones(0).Item("dias_vacaciones"))
                                    prima_vacacional_base = CInt(dias_vacaciones(0).Item("porcentaje_prima"))
                                End If

                                ' prima_vacacional_base is a whole percentage. Example: 12 days ×
                                ' 300 × 25 / 100 = 900. Outside the window, an uncaptured Total
                                ' keeps its earlier value.
                                oConceptos("21").Total = vacaciones_base * mTRABAJADOR.SueldoDiario * (prima_vacacional_base / 100)

                            End If
                        End If

                        ' A zero Total skips the split, but EX21 is still added to EXEN below with
                        ' whatever value it holds.
                        If oConceptos("21").Total <> 0 Then
                            If oConceptosAnuales IsNot Nothing Then
                                Conceptos = oConceptosAnuales("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    Base = SalarioMinimo
                                Else
                                    If SalarioMinimo.ToString.Trim = Conceptos.AcumuladoAnual.ToString.Trim Then
                                        Base = 0
                                    Else
                                        Base = SalarioMinimo - Conceptos.AcumuladoAnual
                                    End If
                                End If
                                If Base < 0 Then
                                    Base = 0
                                End If
                                If Base > oConceptos("21").Total Then
                                    oConceptos("EX21").Total = oConceptos("21").Total
                                    oConceptos("21").Exento = oConceptos("21").Total
                                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                                Else
                                    ' Unlike the proportional variant, the taxed excess is not
                                    ' added to PGR1 here.
                                    If Base > 0 Then
                                        oConceptos("EX21").Total = Base
                                        oConceptos("21").Exento = Base
                                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                                    Else
                                        ' Base was clamped at 0 above, so this branch always runs
                                        ' and records the 0.01 exempt marker.
                                        If Base = 0 Then
                                            oConceptos("EX21").Total = 0.01
                                            oConceptos("21").Exento = 0.01
                                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                                        End If
                                    End If
                                End If
                            Else
                                If (oConceptos("21").Total > SalarioMinimo) And (oConceptos("21").Total > 0) Then
                                    oConceptos("EX21").Total = ((SalarioMinimo))
                                    oConceptos("21").Exento = ((SalarioMinimo))
                                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                                Else
                                    oConceptos("EX21").Total = ((oConceptos("21").Total))
                                    oConceptos("21").Exento = ((oConceptos("21").Total))
                                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                                End If
                            End If
                        End If
                        Conceptos = oConceptos("EXEN")
                        Conceptos.Total = Conceptos.Total + oConceptos("EX21").Total

                    Catch ex As Exception
                        MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
                    End Try

                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' A captured entry pays Cap1 days × SueldoDiario × Cap2 percent when both are nonzero;
    ''' otherwise it uses the Cap3 amount if that is nonzero. Example: 6 days, 300 and 25 give 450.
    ''' Otherwise Total keeps its prior value. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Conceptos As CLS_CONCEPTO
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS

                    Try
                        oConceptos = mCONCEPTOS

                        If oConceptos("21A").Capturado Then
                            If oConceptos("21A").Cap1 <> 0 AndAlso oConceptos("21A").Cap2 <> 0 Then
                                oConceptos("21A").Total = (oConceptos("21A").Cap1) * ((mTRABAJADOR.SueldoDiario)) * (oConceptos("21A").Cap2 / 100)
                            Else
                                If oConceptos("21A").Cap3 <> 0 Then
                                    oConceptos("21A").Total = oConceptos("21A").Cap3
                                End If

                            End If
                        End If
                        Conceptos = oConceptos("PGR1")

                        Conceptos.Total = Conceptos.Total + oConceptos("21A").Total

                        oConceptos("21A").Exento = 0
                        oConceptos("21A").Gravado = oConceptos("21A").Total - oConceptos("21A").Exento

                    Catch ex As Exception
                        MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
                    End Try

                End With
            End With
        End With

    End Function


    ''' <summary>
    ''' Uses the same first-nonzero rule as concept 16 over Cap1, Cap2 and Cap3, keeping the prior
    ''' Total when all are zero. The amount is fully taxed and added to PGR1, so each call adds
    ''' again.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        With mCONCEPTOS
            Try

                oConceptos = mCONCEPTOS


                If oConceptos("22").Cap1 <> 0 Then
                        oConceptos("22").Total = oConceptos("22").Cap1
                Else
                    If oConceptos("22").Cap2 <> 0 Then
                        oConceptos("22").Total = oConceptos("22").Cap2
                    Else
                        If oConceptos("22").Cap3 <> 0 Then
                            oConceptos("22").Total = oConceptos("22").Cap3
                        End If
                    End If
                End If

                oConceptos("PGR1").Total = oConceptos("PGR1").Total + oConceptos("22").Total
                oConceptos("22").Exento = 0
                oConceptos("22").Gravado = oConceptos("22").Total - oConceptos("22").Exento

            Catch ex As Exception
                MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
            End Try
            Return Nothing

        End With
    End Function


End Class
