' Reads, inserts and updates single records of the "Prestamo Materiales" book. GetEntityObject
' resolves the book's header table from BookName, selects rows by num_doc and copies the first
' row's coded columns into a CLS_PrestamoMaterialesInfo. Insert and Update map the same entity
' properties back to those columns as CLS_FieldValues and pass the list, keyed by BookName, to
' Functions.InsertinBook or Functions.UpdateinBook. Every error is written to the console and
' rethrown as a new Exception whose message is prefixed with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
	Public Class CLS_PrestamoMaterialesDAL
		''' <summary>
		''' BookName is the only key this class gives to GetHeaderTableName, InsertinBook and
		''' UpdateinBook, so renaming it redirects all three operations.
		''' </summary>
		Public Const BookName As String = "Prestamo Materiales"
		Public Const SubSetName As String = "SubSet-Prestamo Materiales"
		Public Const HeaderTableName As String = "dbENC150"

		Public Const DetailTableName As String = "dbDET150"

		''' <summary>
		''' A row that is absent does not produce Nothing: the caller gets a fresh entity with
		''' default property values, so a missing record has to be detected from those defaults.
		''' </summary>
		Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_PrestamoMaterialesInfo
			Dim retObj As EntityObjects.CLS_PrestamoMaterialesInfo
			Try
				' The physical table comes from the book name at run time, so the select follows
				' whatever table the book is mapped to.
				Dim DSLink As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

				' The integer Id is formatted straight into the text, so for Id 42 and a resolved
				' table T the query reads "Select * from T where num_doc = 42".
				Dim dtPrestamoMateriales As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", DSLink, Id),
																											CONFIG.SystemConnectionString)


				Dim entityPrestamoMateriales As New EntityObjects.CLS_PrestamoMaterialesInfo

				' A Nothing table or a table with zero rows skips all the assignments below.
				If (Not dtPrestamoMateriales Is Nothing AndAlso
					dtPrestamoMateriales.Rows.Count > 0) Then

					' Only row 0 is read. IIf evaluates both branches and returns an Object, so a
					' DBNull column becomes the empty string and the result is converted
					' late-bound to each property's type.
					entityPrestamoMateriales.Id = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("Num_Doc")), "", dtPrestamoMateriales.Rows(0)("Num_Doc"))
					entityPrestamoMateriales.ClaveTrabajador = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("cve187")), "", dtPrestamoMateriales.Rows(0)("cve187"))
					entityPrestamoMateriales.ApPaterno = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt349")), "", dtPrestamoMateriales.Rows(0)("txt349"))
					entityPrestamoMateriales.ApMaterno = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt350")), "", dtPrestamoMateriales.Rows(0)("txt350"))
					entityPrestamoMateriales.Nombre = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt351")), "", dtPrestamoMateriales.Rows(0)("txt351"))

					' The fha columns (FechaEntrega here, Devolver below) are the ones Insert and
					' Update send as fdFecha.
					entityPrestamoMateriales.FechaEntrega = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("fha343")), "", dtPrestamoMateriales.Rows(0)("fha343"))
					entityPrestamoMateriales.ClaveMaterial = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("cve188")), "", dtPrestamoMateriales.Rows(0)("cve188"))

					entityPrestamoMateriales.Material = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt344")), "", dtPrestamoMateriales.Rows(0)("txt344"))
					entityPrestamoMateriales.Cantidad = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("num159")), "", dtPrestamoMateriales.Rows(0)("num159"))
					entityPrestamoMateriales.Medida = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt345")), "", dtPrestamoMateriales.Rows(0)("txt345"))
					entityPrestamoMateriales.Costo = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("num160")), "", dtPrestamoMateriales.Rows(0)("num160"))

					entityPrestamoMateriales.NoSerie = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt346")), "", dtPrestamoMateriales.Rows(0)("txt346"))
					entityPrestamoMateriales.Devolver = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("fha347")), "", dtPrestamoMateriales.Rows(0)("fha347"))
					entityPrestamoMateriales.Entregado = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt348")), "", dtPrestamoMateriales.Rows(0)("txt348"))
					entityPrestamoMateriales.Saldo = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("num161")), "", dtPrestamoMateriales.Rows(0)("num161"))
					entityPrestamoMateriales.Recibio = IIf(IsDBNull(dtPrestamoMateriales.Rows(0)("txt353")), "", dtPrestamoMateriales.Rows(0)("txt353"))
				End If
				' retObj is assigned only on this path, because any failure above ends in the
				' Throw in the Catch.
				retObj = entityPrestamoMateriales
			Catch ex As Exception
				Dim msgErr As String = String.Format("CLS_PrestamoMaterialesDAL.GetEntityObject: {0}", ex.Message)
				Console.WriteLine(msgErr)
				' The new Exception carries only the message text, so the original exception type
				' and stack trace are dropped.
				Throw New Exception(msgErr)
			End Try
			Return retObj
		End Function

		''' <summary>
		''' A Nothing entity throws inside the Try, so its own Catch rewraps it and the caller sees
		''' the prefixed message. The result is whatever InsertinBook returns.
		''' </summary>
		Public Function Insert(EntityObject As EntityObjects.CLS_PrestamoMaterialesInfo) As Integer
			Dim retValue As Integer

			Try

				If (Not EntityObject Is Nothing) Then

					' Column prefixes follow the field types: cve is fdNumeric, txt is fdCadena,
					' fha is fdFecha and num is fdMonto. Id is not in the list, so it is never
					' written here.
					Dim oCamposValores As New List(Of CLS_FieldValues)
					With EntityObject
						oCamposValores.Add(New CLS_FieldValues("cve187", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.fdNumeric))
						oCamposValores.Add(New CLS_FieldValues("txt349", .ApPaterno, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("txt350", .ApMaterno, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("txt351", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("fha343", .FechaEntrega, eBOOK.DataLayer.ModEnums.FieldType.fdFecha))

						oCamposValores.Add(New CLS_FieldValues("cve188", .ClaveMaterial, eBOOK.DataLayer.ModEnums.FieldType.fdNumeric))

						oCamposValores.Add(New CLS_FieldValues("txt344", .Material, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("num159", .Cantidad, eBOOK.DataLayer.ModEnums.FieldType.fdMonto))

						oCamposValores.Add(New CLS_FieldValues("txt345", .Medida, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("num160", .Costo, eBOOK.DataLayer.ModEnums.FieldType.fdMonto))
						oCamposValores.Add(New CLS_FieldValues("txt346", .NoSerie, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("fha347", .Devolver, eBOOK.DataLayer.ModEnums.FieldType.fdFecha))
						oCamposValores.Add(New CLS_FieldValues("txt348", .Entregado, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("num161", .Saldo, eBOOK.DataLayer.ModEnums.FieldType.fdMonto))

						oCamposValores.Add(New CLS_FieldValues("txt353", .Recibio, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))


					End With

					' The book name, rather than a table constant, tells InsertinBook where the
					' fifteen values go.
					retValue = Functions.InsertinBook(BookName, oCamposValores, Nothing, CONFIG.SystemConnectionString)
				Else
					Throw New Exception("No recibí el parámetro de PrestamoMateriales.")
				End If
			Catch ex As Exception
				Dim msgErr As String = String.Format("CLS_PrestamoMaterialesDAL.Insert: {0}", ex.Message)
				Console.WriteLine(msgErr)
				Throw New Exception(msgErr)
			End Try
			Return retValue
		End Function
		''' <summary>
		''' Sends the same fifteen fields as Insert through UpdateinBook for the record Id. Keep both
		''' lists in step when adding or renaming a column.
		''' </summary>
		Public Function Update(EntityObject As EntityObjects.CLS_PrestamoMaterialesInfo) As Integer
			Dim retValue As Integer
			Try

				If (Not EntityObject Is Nothing) Then

					Dim oCamposValores As New List(Of CLS_FieldValues)
					With EntityObject
						oCamposValores.Add(New CLS_FieldValues("cve187", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.fdNumeric))
						oCamposValores.Add(New CLS_FieldValues("txt349", .ApPaterno, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("txt350", .ApMaterno, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("txt351", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("fha343", .FechaEntrega, eBOOK.DataLayer.ModEnums.FieldType.fdFecha))

						oCamposValores.Add(New CLS_FieldValues("cve188", .ClaveMaterial, eBOOK.DataLayer.ModEnums.FieldType.fdNumeric))

						oCamposValores.Add(New CLS_FieldValues("txt344", .Material, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("num159", .Cantidad, eBOOK.DataLayer.ModEnums.FieldType.fdMonto))

						oCamposValores.Add(New CLS_FieldValues("txt345", .Medida, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("num160", .Costo, eBOOK.DataLayer.ModEnums.FieldType.fdMonto))
						oCamposValores.Add(New CLS_FieldValues("txt346", .NoSerie, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("fha347", .Devolver, eBOOK.DataLayer.ModEnums.FieldType.fdFecha))
						oCamposValores.Add(New CLS_FieldValues("txt348", .Entregado, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))

						oCamposValores.Add(New CLS_FieldValues("num161", .Saldo, eBOOK.DataLayer.ModEnums.FieldType.fdMonto))

						oCamposValores.Add(New CLS_FieldValues("txt353", .Recibio, eBOOK.DataLayer.ModEnums.FieldType.fdCadena))




					End With

					' EntityObject.Id selects the record to change and is passed separately from
					' the field list, so it must hold the num_doc of an existing record.
					retValue = Functions.UpdateinBook(BookName, oCamposValores, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
				Else
					Throw New Exception("No recibí el parámetro de PrestamoMateriales.")
				End If
			Catch ex As Exception
				Dim msgErr As String = String.Format("CLS_PrestamoMaterialesDAL.Insert: {0}", ex.Message)
				Console.WriteLine(msgErr)
				Throw New Exception(msgErr)
			End Try
			Return retValue
		End Function
	End Class
End Namespace
