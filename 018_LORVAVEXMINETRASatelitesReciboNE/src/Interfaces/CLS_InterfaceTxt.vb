' Reads a pipe-delimited payroll receipt text file and turns it into rows of the header table of a
' CLS_BookDataset, recording the import in a log through CLS_BitacoraBAL. ImportDocument reads
' each line. FE, FD, FO and GT records store group-level values in one shared Hashtable. Each DP,
' DD, DI or DH record then creates a row: FillRow copies those stored values into it, and the
' record adds its own detail columns. An FR record empties the Hashtable for the next group. Field
' problems are appended to ErroMessage and the import keeps going, while a wrong field count or a
' failed conversion aborts it. Save must be called separately to push the dataset through Update.
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.CatalogosNomina
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace Interfaces
	Public Class CLS_InterfaceTxt

#Region "Propiedades"

		''' <summary>
		''' Collects every field-validation message from ImportDocument and ValidateField. Nothing
		''' here clears it. After the loop, a non-empty value is what sets HasError on the log
		''' entry.
		''' </summary>
		Public Property ErroMessage As String = String.Empty
		''' <summary>
		''' Trimmed field 9 of the most recent FE record. It appears in every error message, starts
		''' each ClaveNomina, and still holds the last group's value when the catch block builds its
		''' message.
		''' </summary>
		Private RFC As String = String.Empty
		''' <summary>
		''' Set to the segment of the path after its last backslash.
		''' </summary>
		Private NameFile As String = String.Empty
		''' <summary>
		''' Only reset to empty when an FR record is read.
		''' </summary>
		Private ClaveNomina As String = String.Empty

#End Region

#Region "Métodos"

		''' <summary>
		''' Always returns Nothing, so callers learn about field problems only through ErroMessage.
		''' BookDataSet is replaced before any line is read, so the caller's earlier reference is
		''' dropped even if the import fails. An FE record with a blank RFC returns at once, and the
		''' log-saving step after the loop never runs.
		''' </summary>
		Public Function ImportDocument(txtPath As String, ByRef BookDataSet As CLS_BookDataset) As String
			' Grupo counts FE records and gives the 1-based group number used in messages.
			' RegGroup holds the last record type handled. LineCounter is the 1-based line number.
			' All three feed the catch message.
			Dim Grupo As Integer = 0
			Dim RegGroup As String = String.Empty
			Dim LineCounter As Integer = 0

			Try

				Using fileStreamReader As New StreamReader(txtPath, System.Text.Encoding.Default)

				BookDataSet = New CLS_BookDataset("eRecibos", "1>2")
				NameFile = txtPath.Split("\").Last

				Dim HeaderRow As DataRow = BookDataSet.HeaderTable.NewRow()
				' Holds the current group's values keyed by column name. FillRow reads this table
				' as it stands when each detail record arrives, so FE, FD, FO and GT must come
				' before the detail records of their group.
				Dim Hash As Hashtable = New Hashtable()
				Dim Bitacora As New CLS_BitacoraBAL
				' Taken once before reading, so every row of this file gets the same IdBitacora,
				' and the log entry is later looked up again by this id.
				Dim BitacoraId As Integer = Bitacora.GetNextIdBitacora()

				While fileStreamReader.Peek() >= 0
					Dim strLine As String = String.Empty
					Dim aryLine As String() = New String(0) {}

					strLine = fileStreamReader.ReadLine

					'------Quita las diacriticas y caracteres especiales
					strLine = CLS_RegEx.CleanDiacritics(strLine, "[&^_@|a-zA-Z0-9 ,./-]")

					LineCounter += 1

					' Element 0 is the record type and the rest are its fields. For example,
					' "DP|1|2|Sueldo|100.50|0" gives 6 elements, which meets the DP minimum of 6.
					aryLine = strLine.Split("|")

					If aryLine IsNot Nothing AndAlso aryLine.Length > 0 Then

						' A blank line splits into a single empty element that matches no Case, so
						' it is skipped. Unknown types are skipped too. Matching here is
						' case-sensitive, although Validatelength upper-cases.
						Select Case aryLine(0)

							Case "FE"
								' Each FE starts a new group. Hashtable.Add throws on a duplicate
								' key, so the previous group must have ended with FR, or the first
								' Add below fails and aborts the import.
								Grupo += 1
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then
									RFC = aryLine(9).Trim()

									If String.IsNullOrWhiteSpace(RFC) Then
										ErroMessage = "El bloque FE no contiene RFC."
										Return Nothing
									End If

									If IsValid(aryLine(1)) Then
										Hash.Add("Serie", aryLine(1).Trim())
									End If

									If IsValid(aryLine(2)) Then
										Hash.Add("Sucursal", aryLine(2).Trim())
									End If

									If IsValid(aryLine(3)) Then
										Hash.Add("Moneda", aryLine(3).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Moneda del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									' A blank exchange rate is stored as the number 1; any other
									' value is stored as its trimmed text.
									Hash.Add("TipodeCambio", IIf(String.IsNullOrWhiteSpace(aryLine(4)), 1, aryLine(4).Trim))

									If IsValid(aryLine(5)) Then
										Hash.Add("NoControl", aryLine(5).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo No control del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(6)) Then
										Hash.Add("MetodoPago", aryLine(6).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Metodo de pago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(7)) Then
										Hash.Add("CondicionesDePago", aryLine(7).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Condiciones de pago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(8)) Then
										Hash.Add("FormaPago", aryLine(8).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Forma de Pago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									' Stores Nothing and appends a message when the value is not
									' exactly 13 characters long.
									Hash.Add("RFC", ValidateField(aryLine(9).Trim, "RFC"))

									If IsValid(aryLine(10)) Then
										Hash.Add("RazonSocial", aryLine(10).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Razon Social del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(11)) Then
										Hash.Add("Calle", aryLine(11).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Calle del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(12)) Then
										Hash.Add("NoExterior", aryLine(12).Trim())
									End If

									' A blank interior number becomes DBNull, while the blank
									' optional fields below become empty strings.
									Hash.Add("NoInterior", IIf(String.IsNullOrWhiteSpace(aryLine(13)), DBNull.Value, aryLine(13).Trim()))

									Hash.Add("Referencia", IIf(String.IsNullOrWhiteSpace(aryLine(14)), String.Empty, aryLine(14).Trim()))

									If IsValid(aryLine(15)) Then
										Hash.Add("Colonia", aryLine(15).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Colonia del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									Hash.Add("Localidad", IIf(String.IsNullOrWhiteSpace(aryLine(16)), String.Empty, aryLine(16).Trim()))

									If IsValid(aryLine(17)) Then
										Hash.Add("Municipio", aryLine(17).Trim())
									End If

									If IsValid(aryLine(18)) Then
										Hash.Add("Estado", aryLine(18).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Estado del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(19)) Then
										Hash.Add("Pais", aryLine(19).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Pais del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(20)) Then
										Hash.Add("CodigoPostal", aryLine(20).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Codigo postal del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									Hash.Add("Email", IIf(String.IsNullOrWhiteSpace(aryLine(21)), String.Empty, aryLine(21).Trim()))

									If IsValid(aryLine(22)) Then
										' Val reads only the leading numeric part with a period as
										' the decimal sign, so "1,200.50" gives 1 and text gives
										' 0.
										Hash.Add("Subtotal", Val(aryLine(22)))
									Else
										ErroMessage = $"{ErroMessage} (El campo Subtotal del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(23)) Then
										' Kept as text here; FillRow converts it with Val when the
										' row is filled.
										Hash.Add("IVAImporte", aryLine(23).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo IvaImporte del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(24)) Then
										Hash.Add("Total", Val(aryLine(24)))
									Else
										ErroMessage = $"{ErroMessage} (El campo Total del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

								End If

							Case "FD"
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then
									If IsValid(aryLine(1)) Then
										Hash.Add("ConceptoPago", aryLine(1).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo ConceptoPago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If
								End If

							Case "FO"
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then
									' Each of the ten observation fields becomes an empty string
									' when blank; Validatelength has already required at least 11
									' elements.
									Hash.Add("EncObservaciones1", IIf(String.IsNullOrWhiteSpace(aryLine(1)), String.Empty, aryLine(1).Trim()))
									Hash.Add("EncObservaciones2", IIf(String.IsNullOrWhiteSpace(aryLine(2)), String.Empty, aryLine(2).Trim()))
									Hash.Add("EncObservaciones3", IIf(String.IsNullOrWhiteSpace(aryLine(3)), String.Empty, aryLine(3).Trim()))
									Hash.Add("EncObservaciones4", IIf(String.IsNullOrWhiteSpace(aryLine(4)), String.Empty, aryLine(4).Trim()))
									Hash.Add("EncObservaciones5", IIf(String.IsNullOrWhiteSpace(aryLine(5)), String.Empty, aryLine(5).Trim()))
									Hash.Add("EncObservaciones6", IIf(String.IsNullOrWhiteSpace(aryLine(6)), String.Empty, aryLine(6).Trim()))
									Hash.Add("EncObservaciones7", IIf(String.IsNullOrWhiteSpace(aryLine(7)), String.Empty, aryLine(7).Trim()))
									Hash.Add("EncObservaciones8", IIf(String.IsNullOrWhiteSpace(aryLine(8)), String.Empty, aryLine(8).Trim()))
									Hash.Add("EncObservaciones9", IIf(String.IsNullOrWhiteSpace(aryLine(9)), String.Empty, aryLine(9).Trim()))
									Hash.Add("EncObservaciones10", IIf(String.IsNullOrWhiteSpace(aryLine(10)), String.Empty, aryLine(10).Trim()))
								End If

							Case "GT"
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then

									If IsValid(aryLine(1)) Then
										Hash.Add("RegistroPatronal", aryLine(1).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Registro patronal del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(2)) Then
										Hash.Add("NumEmpleado", aryLine(2).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo NumEmpleado del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(3)) Then
										Hash.Add("CURP", aryLine(3).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo Curp del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(4)) Then
										' ValidateField converts this value with CInt, so a
										' non-numeric regime throws. The catch block below then
										' aborts the whole import instead of adding a message.
										Hash.Add("TipoRegimen", ValidateField(aryLine(4).Trim(), "TipoRegimen"))
									Else
										ErroMessage = $"{ErroMessage} (El campo TipoRegimen del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									If IsValid(aryLine(5)) Then
										Hash.Add("NumSeguridadSocial", aryLine(5).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo NumSeguridadSocial del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If
									If IsValid(aryLine(6)) Then
										' The parsed date is stored as text, and FillRow turns it
										' back into a Date with GetDate.
										Hash.Add("FechaPago", CLS_DateTime.ParseExact(aryLine(6)).ToString)
									Else
										ErroMessage = $"{ErroMessage} (El campo FechaPago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If
									If IsValid(aryLine(7)) Then
										Hash.Add("FechaInicialPago", CLS_DateTime.ParseExact(aryLine(7)).ToString)
									Else
										ErroMessage = $"{ErroMessage} (El campo FechaInicialPago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If
									If IsValid(aryLine(8)) Then
										Hash.Add("FechaFinalPago", CLS_DateTime.ParseExact(aryLine(8)).ToString)
									Else
										ErroMessage = $"{ErroMessage} (El campo Fecha final pago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If
									If IsValid(aryLine(9)) Then
										Hash.Add("NumDiasPagados", aryLine(9))
									Else
										ErroMessage = $"{ErroMessage} (El campo NumDiasPagados del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If
									' These fields are stored trimmed with no presence check, so
									' blanks reach the row as empty strings.
									Hash.Add("Departamento", aryLine(10).Trim())
									' A blank CLABE or Banco is stored as Nothing with no message.
									' A non-blank value that fails its check is also stored as
									' Nothing, but a message is added.
									Hash.Add("CLABE", ValidateField(aryLine(11).Trim(), "CLABE"))
									Hash.Add("Banco", ValidateField(aryLine(12).Trim(), "Banco"))
									If IsValid(aryLine(13)) Then
										' Stored as the object ParseExact returns, not as text,
										' and added only when present, so FillRow can tell a
										' missing start date from a given one.
										Hash.Add("FechaInicioRelLaboral", CLS_DateTime.ParseExact(aryLine(13).ToString))
									End If
									Hash.Add("Antiguedad", aryLine(14).Trim())
									Hash.Add("Puesto", aryLine(15).Trim())
									Hash.Add("TipoContrato", aryLine(16).Trim())
									Hash.Add("TipoJornada", aryLine(17).Trim())
									If IsValid(aryLine(18)) Then
										Hash.Add("PeriodicidadPago", aryLine(18).Trim())
									Else
										ErroMessage = $"{ErroMessage} (El campo PeriodicidadPago del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If
									Hash.Add("SalarioBaseCotApor", aryLine(19).Trim())
									Hash.Add("RiesgoPuesto", ValidateField(aryLine(20), "RiesgoPuesto"))
									Hash.Add("SalarioDiarioIntegrado", aryLine(21).Trim())
									If IsValid(aryLine(2)) AndAlso IsValid(aryLine(7)) AndAlso IsValid(aryLine(8)) Then
										' The key is RFC + employee number + start date + end
										' date, with both dates as yyyyMMdd. A 13-character RFC
										' and employee "15" give 13+2+8+8 = 31 characters. The raw
										' fields are read with CDate here, so the dates must also
										' parse under the current culture, or the import aborts.
										Hash.Add("ClaveNomina", $"{RFC}{aryLine(2)}{CDate(aryLine(7)).ToString("yyyyMMdd")}{CDate(aryLine(8)).ToString("yyyyMMdd")}")
									End If
								End If

							Case "DP"
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then
									' Each movement record makes a fresh row carrying a copy of
									' the group's accumulated values, plus its own columns.
									HeaderRow = BookDataSet.HeaderTable.NewRow()
									FillRow(HeaderRow, Hash, BitacoraId)
									If IsValid(aryLine(1)) Then
										HeaderRow("TipoPercepcion_Deduccion") = ValidateField(aryLine(1).Trim(), "TipoPercepcion_Deduccion")
									Else
										ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									HeaderRow("Clave") = ValidateField(aryLine(2).Trim(), "Clave")
									HeaderRow("Concepto") = aryLine(3).Trim()
									' IIf evaluates both branches, so Val always runs. A blank
									' amount still ends up as DBNull, and anything else goes
									' through Val.
									HeaderRow("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(aryLine(4).Trim), DBNull.Value, Val(aryLine(4)))
									HeaderRow("ImporteExento") = IIf(String.IsNullOrWhiteSpace(aryLine(5).Trim), DBNull.Value, Val(aryLine(5)))
									HeaderRow("TipoMovimiento") = "P"

									' Rows are added even when their fields produced messages.
									' ErroMessage only flags the log entry.
									BookDataSet.HeaderTable.Rows.Add(HeaderRow)
								End If

							Case "DD"
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then
									' Same layout as DP, but marked as a deduction with
									' TipoMovimiento "D".
									HeaderRow = BookDataSet.HeaderTable.NewRow()
									FillRow(HeaderRow, Hash, BitacoraId)
									If IsValid(aryLine(1)) Then
										HeaderRow("TipoPercepcion_Deduccion") = ValidateField(aryLine(1).Trim(), "TipoPercepcion_Deduccion")
									Else
										ErroMessage = $"{ErroMessage} (El campo TipoPercepcion_Deduccion del RFC {RFC} en el grupo {Grupo} es obligatorio)" & vbNewLine
									End If

									HeaderRow("Clave") = ValidateField(aryLine(2).Trim(), "Clave")
									HeaderRow("Concepto") = aryLine(3).Trim()
									HeaderRow("ImporteGravado") = IIf(String.IsNullOrWhiteSpace(aryLine(4).Trim), DBNull.Value, Val(aryLine(4)))
									HeaderRow("ImporteExento") = IIf(String.IsNullOrWhiteSpace(aryLine(5).Trim), DBNull.Value, Val(aryLine(5)))
									HeaderRow("TipoMovimiento") = "D"

									BookDataSet.HeaderTable.Rows.Add(HeaderRow)
								End If

							Case "DI"
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then
									' Disability rows need at least 4 elements. Days and type are
									' kept as raw text, and the discount goes through Val.
									HeaderRow = BookDataSet.HeaderTable.NewRow()
									FillRow(HeaderRow, Hash, BitacoraId)
									HeaderRow("DiasIncapacidad") = IIf(String.IsNullOrWhiteSpace(aryLine(1).Trim), DBNull.Value, aryLine(1))
									HeaderRow("TipoIncapacidad") = IIf(String.IsNullOrWhiteSpace(aryLine(2).Trim), DBNull.Value, aryLine(2))
									HeaderRow("DescuentoIncapacidad") = IIf(String.IsNullOrWhiteSpace(aryLine(3).Trim), DBNull.Value, Val(aryLine(3)))
									HeaderRow("TipoMovimiento") = "I"
									BookDataSet.HeaderTable.Rows.Add(HeaderRow)
								End If

							Case "DH"
								RegGroup = aryLine(0)
								If Validatelength(aryLine, Grupo, LineCounter) Then
									HeaderRow = BookDataSet.HeaderTable.NewRow()
									FillRow(HeaderRow, Hash, BitacoraId)
									' Only DOBLES and TRIPLES, in any letter case, are rewritten
									' to "Dobles" or "Triples". Any other value passes unchanged.
									If Not String.IsNullOrWhiteSpace(aryLine(2).Trim) Then
										Select Case aryLine(2).ToUpper.Trim
											Case "DOBLES"
												aryLine(2) = "Dobles"
											Case "TRIPLES"
												aryLine(2) = "Triples"
										End Select
									End If
									HeaderRow("DiasHorasExtra") = IIf(String.IsNullOrWhiteSpace(aryLine(1).Trim), DBNull.Value, aryLine(1))
									HeaderRow("TipoHorasExtra") = IIf(String.IsNullOrWhiteSpace(aryLine(2).Trim), DBNull.Value, aryLine(2))
									HeaderRow("HorasExtra") = IIf(String.IsNullOrWhiteSpace(aryLine(3).Trim), DBNull.Value, aryLine(3))
									HeaderRow("ImportePagadoHorasExtra") = IIf(String.IsNullOrWhiteSpace(aryLine(4).Trim), DBNull.Value, Val(aryLine(4)))
									HeaderRow("TipoMovimiento") = "H"
									BookDataSet.HeaderTable.Rows.Add(HeaderRow)
								End If

							Case "FR"
								' Clearing the table is what lets the next FE add its keys without
								' a duplicate-key exception. It also keeps one group's values out
								' of the next group's rows. FR goes through no length check and
								' does not update RegGroup.
								Hash = New Hashtable
								ClaveNomina = String.Empty
						End Select
					Else
						Throw New Exception($"Linea Incorrecta, no tiene datos Linea:[{LineCounter}]")
					End If
				End While

				If BookDataSet IsNot Nothing Then
					' A file with no movement rows leaves no log entry. Otherwise the rows are
					' logged under the file name, and the entry is read back by BitacoraId to set
					' HasError from ErroMessage.
					If BookDataSet.HeaderTable.Rows.Count > 0 Then
						Bitacora.Save(BookDataSet.HeaderTable, txtPath.Split("\").Last())
						Dim Bitac = New CLS_BitacoraInfo
						Bitac = Bitacora.GetentityObject(BitacoraId)

						If Bitac IsNot Nothing Then
							If Not String.IsNullOrWhiteSpace(ErroMessage) Then
								Bitac.HasError = True
							Else
								Bitac.HasError = False
							End If
							Bitacora.Save(Bitac)
						End If
					End If
				End If
				End Using

			Catch ex As Exception
				' Any failure is rethrown as a plain Exception. Its message carries the line
				' number, the current RFC and the last record type, followed by the original
				' message and stack trace.
				Dim Msg As String = $"EL error fue en la linea {LineCounter} RFC {RFC} el registro {RegGroup}{vbNewLine} "
				Throw New Exception(Msg & ex.Message & vbNewLine & ex.StackTrace)
			End Try

			Return Nothing
		End Function

		''' <summary>
		''' Persists the dataset only when it has rows. ImportDocument does not call this, so
		''' callers must, after a successful import.
		''' </summary>
		Public Sub Save(ByRef BookDataSet As CLS_BookDataset)
			If BookDataSet IsNot Nothing Then
				If BookDataSet.HeaderTable.Rows.Count > 0 Then
					BookDataSet.Update()
				End If
			End If
		End Sub

		''' <summary>
		''' Copies the current group's values into a detail row. A key never added to the Hashtable
		''' reads back as Nothing, such as a missing Serie or a FechaInicioRelLaboral that was not
		''' given. CNomina receives the log id.
		''' </summary>
		Private Sub FillRow(ByRef Row As DataRow, HashTable As Hashtable, CNomina As Integer)
			Row("Serie") = HashTable("Serie")
			Row("Sucursal") = HashTable("Sucursal")
			Row("Moneda") = HashTable("Moneda")
			Row("TipodeCambio") = HashTable("TipodeCambio")
			Row("NoControl") = HashTable("NoControl")
			Row("MetodoPago") = HashTable("MetodoPago")
			Row("CondicionesDePago") = HashTable("CondicionesDePago")
			Row("FormaPago") = HashTable("FormaPago")
			Row("RFC") = HashTable("RFC")
			Row("RazonSocial") = HashTable("RazonSocial")
			Row("Calle") = HashTable("Calle")
			Row("NoExterior") = HashTable("NoExterior")
			Row("NoInterior") = HashTable("NoInterior")
			Row("Referencia") = HashTable("Referencia")
			Row("Colonia") = HashTable("Colonia")
			Row("Localidad") = HashTable("Localidad")
			Row("Municipio") = HashTable("Municipio")
			Row("Estado") = HashTable("Estado")
			Row("Pais") = HashTable("Pais")
			Row("CodigoPostal") = HashTable("CodigoPostal")
			Row("Email") = HashTable("Email")
			Row("Subtotal") = Val(HashTable("Subtotal"))
			Row("IVAImporte") = Val(HashTable("IVAImporte"))
			Row("IdBitacora") = CNomina
			Row("Total") = Val(HashTable("Total"))
			Row("ConceptoPago") = HashTable("ConceptoPago")
			Row("EncObservaciones1") = HashTable("EncObservaciones1")
			Row("EncObservaciones2") = HashTable("EncObservaciones2")
			Row("EncObservaciones3") = HashTable("EncObservaciones3")
			Row("EncObservaciones4") = HashTable("EncObservaciones4")
			Row("EncObservaciones5") = HashTable("EncObservaciones5")
			Row("EncObservaciones6") = HashTable("EncObservaciones6")
			Row("EncObservaciones7") = HashTable("EncObservaciones7")
			Row("EncObservaciones8") = HashTable("EncObservaciones8")
			Row("EncObservaciones9") = HashTable("EncObservaciones9")
			Row("EncObservaciones10") = HashTable("EncObservaciones10")
			Row("RegistroPatronal") = HashTable("RegistroPatronal")
			Row("NumEmpleado") = HashTable("NumEmpleado")
			Row("CURP") = HashTable("CURP")
			Row("TipoRegimen") = HashTable("TipoRegimen")
			Row("NumSeguridadSocial") = HashTable("NumSeguridadSocial")
			' GetDate returns the Date default value for a missing or empty date, so such a row
			' gets that minimum date rather than DBNull.
			Row("FechaPago") = GetDate(HashTable("FechaPago"))
			Row("FechaInicialPago") = GetDate(HashTable("FechaInicialPago"))
			Row("FechaFinalPago") = GetDate(HashTable("FechaFinalPago"))
			Row("NumDiasPagados") = HashTable("NumDiasPagados")
			Row("Departamento") = HashTable("Departamento")
			Row("CLABE") = HashTable("CLABE")
			Row("Banco") = HashTable("Banco")
			' IIf evaluates GetDate even when the key is missing, which is harmless because
			' GetDate returns the default Date for Nothing.
			Row("FechaInicioRelLaboral") = IIf(HashTable("FechaInicioRelLaboral") IsNot Nothing, GetDate(HashTable("FechaInicioRelLaboral")), DBNull.Value)
			Row("Antiguedad") = HashTable("Antiguedad")
			Row("Puesto") = HashTable("Puesto")
			Row("TipoContrato") = HashTable("TipoContrato")
			Row("TipoJornada") = HashTable("TipoJornada")
			Row("PeriodicidadPago") = HashTable("PeriodicidadPago")
			Row("ClaveNomina") = HashTable("ClaveNomina")
			' Every row is stamped with version "2".
			Row("Version") = "2"
			Row("SalarioBaseCotApor") = Val(HashTable("SalarioBaseCotApor"))
			Row("RiesgoPuesto") = HashTable("RiesgoPuesto")
			Row("SalarioDiarioIntegrado") = Val(HashTable("SalarioDiarioIntegrado"))
		End Sub

		''' <summary>
		''' Parses with CDate under the current culture, then rebuilds the Date from its year, month
		''' and day. A value carrying a time such as 14:30 comes back at midnight of the same day.
		''' Empty or Nothing returns the default Date.
		''' </summary>
		Private Function GetDate(Fecha As String) As Date
			If Not String.IsNullOrEmpty(Fecha) Then
				Dim FechaValue As Date = CDate(Fecha)
				Dim FechaS() As String = FechaValue.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture).Split("/")

				FechaValue = New Date(FechaS(0), FechaS(1), FechaS(2))

				Return FechaValue
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' True when the value, converted to text if needed, has a non-blank character. A Nothing
		''' argument throws at GetType, but callers only pass elements of a split array.
		''' </summary>
		Private Function IsValid(value As Object) As Boolean
			If value.GetType IsNot GetType(String) Then
				value = value.ToString()
			End If
			If Not String.IsNullOrWhiteSpace(CStr(value)) Then
				Return True
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Returns the normalised value when it passes. Otherwise it falls through to Nothing, with
		''' a message appended for real failures. Blank Banco, CLABE and RiesgoPuesto values return
		''' Nothing silently.
		''' </summary>
		Private Function ValidateField(Value As String, FieldName As String) As String

			Select Case FieldName
				Case "TipoRegimen"
					' CInt throws on non-numeric text, and the exception reaches ImportDocument's
					' catch block.
					If CLS_Catalogos.CLS_TipoRegimen.VerifyCode(CInt(Value)) Then
						Value = FillValues(Value)
						Return Value
					Else
						ErroMessage = $"{ErroMessage} (Verificar el campo TipoRegimen del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de TipoRegimen.)" & vbNewLine & " "
					End If

				Case "Banco"
					If Not String.IsNullOrWhiteSpace(Value) Then
						' The code is padded before the catalog lookup, so "2" is looked up as
						' "002".
						Value = FillValues(Value)
						If Not CLS_Catalogos.CLS_Bancos.VerifyCode(Value) Then
							ErroMessage = $"{ErroMessage} (Verificar el campo Banco del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de bancos.)" & vbNewLine & " "
						Else
							Return Value
						End If
					End If

				Case "RiesgoPuesto"
					If Not String.IsNullOrWhiteSpace(Value) Then
						If CLS_Catalogos.CLS_RiesgoPuesto.VerifyCode(CInt(Value)) Then
							Value = FillValues(Value)
							Return Value
						Else
							ErroMessage = $"{ErroMessage} (Verificar el campo RiesgoPuesto del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de RiesgoPuesto.)" & vbNewLine & " "
						End If
					End If

				Case "TipoPercepcion_Deduccion"
					' Padded the same way, so "1" is checked as "001".
					Value = FillValues(Value)
					If Not CLS_Catalogos.CLS_TipoPercepcion_Deduccion.VerifyCode(Value) Then
						ErroMessage = $"{ErroMessage} (Verificar el campo TipoPercepcion_Deduccion del RFC " & RFC & " el valor " & Value & " no existe en el catalogo de TipoPercepcion_Deduccion. " & vbNewLine
					Else
						Return Value
					End If

				Case "CLABE"
					If Not String.IsNullOrWhiteSpace(Value) Then
						' Only the length is compared: exactly 18 characters passes.
						If Value.Length <> 18 Then
							ErroMessage = $"{ErroMessage} (Verificar el campo CLABE del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbNewLine & " "
						Else
							Return Value
						End If
					End If

				Case "Clave"
					' Clave is never rejected and is only padded, so "5" becomes "005".
					Value = FillValues(Value)
					Return Value

				Case "Curp"
					If Value.Length <> 18 Then
						ErroMessage = $"{ErroMessage} (Verificar el campo Curp del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 18 digitos.)" & vbNewLine & " "
					Else
						Return Value
					End If

				Case "RFC"
					' The RFC must be exactly 13 characters, so a 12-character value fails.
					If Value.Length <> 13 Then
						ErroMessage = $"{ErroMessage} (Verificar el campo RFC del RFC " & RFC & " la longitud del valor " & Value & " Debe ser de 13 digitos.)" & vbNewLine & " "
					Else
						Return Value
					End If
			End Select

			Return Nothing

		End Function

		''' <summary>
		''' Trims, then left-pads with zeros to at least 3 characters. "7" becomes "007", while
		''' "1234" is returned unchanged.
		''' </summary>
		Private Function FillValues(Value As String) As String
			Dim Result As String = String.Empty
			Result = Value.Trim()
			If Result.Length < 3 Then
				Do While Result.Length < 3
					Result = $"0{Result}"
				Loop
			End If

			Return Result
		End Function

		''' <summary>
		''' Checks the minimum element count per record type, counting the type itself. FE needs 25:
		''' its type plus 24 fields. Extra trailing fields pass because only a shortfall throws. A
		''' short line throws with its line and group number. Only types not listed here return
		''' False.
		''' </summary>
		Private Function Validatelength(Split() As String, Grupo As Integer, LineCounter As Integer) As Boolean
			Try
				Select Case Split(0).ToString().ToUpper()
					Case "FE"
						If Split.Length < 25 Then
							Throw New Exception("Linea: " & LineCounter & ": la longitud del apartado FE en el grupo " & Grupo & " debe ser de 24 posiciones. favor de verificarlo.")
						Else
							Return True
						End If
					Case "FD"
						If Split.Length < 2 Then
							Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado FD en el grupo " & Grupo & " debe ser de 1 posicion. Favor de verificarlo")
						Else
							Return True
						End If
					Case "FO"
						If Split.Length < 11 Then
							Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado FO en el grupo " & Grupo & " debe ser de 10 posiciones. Favor de verificarlo")
						Else
							Return True
						End If
					Case "GT"
						If Split.Length < 22 Then
							Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado GT en el grupo " & Grupo & " debe ser de 21 posiciones. Favor de verificarlos. ")
						Else
							Return True
						End If
					Case "DP"
						If Split.Length < 6 Then
							Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DP en el grupo " & Grupo & " debe ser de 5 posiciones. Favor de verificarlos. ")
						Else
							Return True
						End If
					Case "DD"
						If Split.Length < 6 Then
							Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DD en el grupo " & Grupo & " debe ser de 5 posiciones. Favor de verificarlos. ")
						Else
							Return True
						End If
					Case "DI"
						If Split.Length < 4 Then
							Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DI en el grupo " & Grupo & " debe ser de 3 posiciones. Favor de verificarlos. ")
						Else
							Return True
						End If
					Case "DH"
						If Split.Length < 5 Then
							Throw New Exception("Linea: " & LineCounter & ": La longitud del apartado DH en el grupo " & Grupo & " debe ser de 4 posiciones. Favor de verificarlos. ")
						Else
							Return True
						End If
				End Select
			Catch ex As Exception
				Throw ex
			End Try

			Return False
		End Function

#End Region

	End Class
End Namespace
