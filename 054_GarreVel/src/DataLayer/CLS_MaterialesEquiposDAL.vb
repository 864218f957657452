' Reads and writes the "Materiales / Equipos" book through the eBOOK library, where each item is a
' single header row keyed by num_doc with no detail rows. GetEntityObject maps seven columns onto
' a CLS_MaterialesEquiposInfo. Insert and Update map the same seven properties back into a field
' list for InsertinBook or UpdateinBook, so the column names and field types must match across the
' three methods. Failures are logged to the console and rethrown as a new Exception naming the
' method.
Imports System.Data
Imports Common = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports eBOOK = LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_MaterialesEquiposDAL

	'+--------------------------------------------------------------------------+
	'+								 Declaraciones								+
	'+--------------------------------------------------------------------------+

	Public Const BookName As String = "Materiales / Equipos"
	Public Const SubSetName As String = "SubSet-Materiales / Equipos"
	Public Const HeaderTableName As String = "dbENC111"
	Public Const DetailTableName As String = "dbDET111"

	'+-----------------------------------------------------------------------+
	'+               Se obtienen los datos del encabezado                    |
	'+-----------------------------------------------------------------------+
	Function GetEntityObject(ByVal Id As Integer) As CLS_MaterialesEquiposInfo

		Try
			' Only the header table is resolved, because no detail table is queried for this book.
			Dim dbENC As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
			Dim DA As DataTable
			Dim Qry As String

			' Id 7, for example, runs "Select * from <header table> where num_doc = 7". A missing
			' row leaves the returned object at its defaults instead of returning Nothing.
			Qry = String.Format("Select * from {0} where num_doc = {1}", dbENC, Id)
			DA = SqlHelper.ExecuteDatatable(Qry, CONFIG.SystemConnectionString)
			Dim EntityObject As New CLS_MaterialesEquiposInfo
			If Not DA Is Nothing AndAlso DA.Rows.Count > 0 Then
				' Only the first matching row is read. On DBNull, text and key columns fall back
				' to an empty string and the num columns fall back to 0.
				EntityObject.Id = IIf(IsDBNull(DA.Rows(0)("Num_Doc")), "", DA.Rows(0)("Num_Doc"))

				EntityObject.Descripcion = IIf(IsDBNull(DA.Rows(0)("txt247")), "", DA.Rows(0)("txt247"))
				EntityObject.Medida = IIf(IsDBNull(DA.Rows(0)("txt248")), "", DA.Rows(0)("txt248"))
				EntityObject.TipoMaterial = IIf(IsDBNull(DA.Rows(0)("txt249")), "", DA.Rows(0)("txt249"))
				EntityObject.Clave = IIf(IsDBNull(DA.Rows(0)("cve162")), "", DA.Rows(0)("cve162"))
				EntityObject.UnidadaControlar = IIf(IsDBNull(DA.Rows(0)("num119")), 0, DA.Rows(0)("num119"))
				EntityObject.Expira = IIf(IsDBNull(DA.Rows(0)("num120")), 0, DA.Rows(0)("num120"))
				EntityObject.Precio = IIf(IsDBNull(DA.Rows(0)("num121")), 0, DA.Rows(0)("num121"))

			End If

			Return EntityObject

		Catch ex As Exception
			Dim msg As String = String.Format("CLS_MaterialesEquiposDAL.GetEntityObject: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try

	End Function

	''' <summary>
	''' Inserts one item and returns the Integer from InsertinBook. A Nothing argument is rejected
	''' up front.
	''' </summary>
	Function Insert(ByVal EntityObject As CLS_MaterialesEquiposInfo) As Integer

		Try
			If EntityObject Is Nothing Then
				Throw New Exception("No recibí el parámetro de MaterialesEquipos.")
			End If

			'	************************************ Encabezado del libro de MaterialesEquipos **********************
			Dim HdrFields As New List(Of Common.CLS_FieldValues)
			With EntityObject
				HdrFields.Add(New Common.CLS_FieldValues("txt247", .Descripcion))
				HdrFields.Add(New Common.CLS_FieldValues("txt248", .Medida))
				HdrFields.Add(New Common.CLS_FieldValues("txt249", .TipoMaterial))
				' cve162 is sent as a database key and the three num columns as money values.
				' GetEntityObject reads them back with 0 as the null default.
				HdrFields.Add(New Common.CLS_FieldValues("cve162", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tfDatabaseKey))
				HdrFields.Add(New Common.CLS_FieldValues("num119", .UnidadaControlar, eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))
				HdrFields.Add(New Common.CLS_FieldValues("num120", .Expira, eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))
				HdrFields.Add(New Common.CLS_FieldValues("num121", .Precio, eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))

			End With

			' This book has no detail rows, so the detail argument is Nothing.
			Return eBOOK.DataLayer.Functions.InsertinBook(BookName, HdrFields, Nothing, CONFIG.SystemConnectionString)

		Catch ex As Exception
			Dim msg As String = String.Format("CLS_MaterialesEquiposDAL.Insert: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try

	End Function

	''' <summary>
	''' Overwrites the item whose Id is passed to UpdateinBook. That Id is converted with CLng, so
	''' it must be numeric.
	''' </summary>
	Function Update(ByVal EntityObject As CLS_MaterialesEquiposInfo) As Integer

		Try
			If EntityObject Is Nothing Then
				Throw New Exception("No recibí el parámetro de MaterialesEquipos.")
			End If

			'	************************************ Encabezado del libro de MaterialesEquipos **********************
			Dim HdrFields As New List(Of Common.CLS_FieldValues)
			With EntityObject
				HdrFields.Add(New Common.CLS_FieldValues("txt247", .Descripcion))
				HdrFields.Add(New Common.CLS_FieldValues("txt248", .Medida))
				HdrFields.Add(New Common.CLS_FieldValues("txt249", .TipoMaterial))
				HdrFields.Add(New Common.CLS_FieldValues("cve162", .Clave, eBOOK.DataLayer.ModEnums.FieldType.tfDatabaseKey))
				HdrFields.Add(New Common.CLS_FieldValues("num119", .UnidadaControlar, eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))
				HdrFields.Add(New Common.CLS_FieldValues("num120", .Expira, eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))
				HdrFields.Add(New Common.CLS_FieldValues("num121", .Precio, eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))

			End With

			' Here the detail argument is an empty list rather than the Nothing that Insert
			' passes.
			Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, HdrFields, New List(Of List(Of Common.CLS_FieldValues)), CLng(EntityObject.Id), CONFIG.SystemConnectionString)

		Catch ex As Exception
			Dim msg As String = String.Format("CLS_MaterialesEquiposDAL.Update: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try

	End Function

End Class
End Namespace
