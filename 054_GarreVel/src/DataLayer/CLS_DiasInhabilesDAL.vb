' Reads and writes the non-working-days book, which has a header row with a description and an
' event type, plus detail rows that each pair a date with a key. GetEntityObject looks up both
' table names from the book name and maps the rows for one document number onto the entity. Insert
' and Update flatten the entity into column, value and field-type lists for the shared book
' functions. Each method writes a failure to the console and rethrows it with a class and method
' prefix.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_DiasInhabilesDAL
    ''' <summary>
    ''' This is the key passed to the Functions helpers, both to look up the real table names and to
    ''' insert or update the book.
    ''' </summary>
    Public Const BookName As String = "dias inhabiles"
    Public Const SubSetName As String = "SubSet-dias inhabiles"
    Public Const HeaderTableName As String = "dbENC25"
    Public Const DetailTableName As String = "dbDET25"

	Public Function GetEntityObject(ByVal Id As Integer) As CLS_DiasInhabilesInfo
		Try
			Dim strHeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
			Dim strDetailTableName As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
			Dim dt As DataTable
			Dim rows As DataRow

			'Encabezado
			dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", strHeaderTableName, Id), CONFIG.SystemConnectionString)
			' When no header row matches, this object is returned with Id unset and its header
			' fields at their defaults, yet its details are still loaded below.
			Dim EntityObject As New CLS_DiasInhabilesInfo
			If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
				With EntityObject
					.Id = Id
					' IIf evaluates both branches and returns Object, so a null txt31 becomes an
					' empty string and the value is converted on assignment.
					.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt31")), "", dt.Rows(0)("txt31"))
					.TipoEvento = IIf(IsDBNull(dt.Rows(0)("cve42")), "", dt.Rows(0)("cve42"))
				End With
			End If

			'Detalle
			dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", strDetailTableName, Id), CONFIG.SystemConnectionString)
			Dim lstDETInfo As New List(Of CLS_DiasInhabilesDETInfo)
			Dim obj As CLS_DiasInhabilesDETInfo
			' The detail query also requires num_doc > 0, so for an Id of 0 or below no detail
			' rows come back; for Id 7 it filters num_doc > 0 and num_doc = 7.
			If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                For Each rows In dt.Rows
					obj = New CLS_DiasInhabilesDETInfo
                    With obj
						' Null dates and keys fall back to 0 rather than to an empty string.
						.Fecha = IIf(IsDBNull(rows("fha32")), 0, rows("fha32"))
						.Clave = IIf(IsDBNull(rows("cve42")), 0, rows("cve42"))
					End With
					EntityObject.Detalle.Add(obj)
				Next
			End If
			Return EntityObject
		Catch ex As Exception
			Dim msg As String = String.Format("CLS_DiasInhabilesDAL.GetEntityObject: {0}", ex.Message)
			Console.WriteLine(msg)
			' Only the message text goes with the new exception; the caught exception is not
			' attached to it.
			Throw New Exception(msg)
		End Try
	End Function

	''' <summary>
	''' Returns whatever Functions.InsertinBook returns. An empty Detalle sends an empty detail
	''' list, while a Nothing Detalle makes the For Each throw, and that error is rewrapped below.
	''' </summary>
	Public Function Insert(ByVal EntityObject As CLS_DiasInhabilesInfo) As Integer
		Try
			If EntityObject Is Nothing Then
				Throw New Exception("No recibí el parámetro de Dias Inhabiles.")
			End If

			'Encabezado
			Dim objHeader As New List(Of CLS_FieldValues)
			' TipoEvento and Clave are sent as account-type fields and Fecha as a date, matching
			' the types used in Update.
			With EntityObject
				objHeader.Add(New CLS_FieldValues("txt31", .Descripcion, ModEnums.FieldType.FT_CHAR)) 'Descripcion
                objHeader.Add(New CLS_FieldValues("cve42", .TipoEvento, ModEnums.FieldType.FT_CUENTA)) 'Tipo de Evento
            End With

			'Detalle
			Dim itemsDetail As New List(Of List(Of CLS_FieldValues))
			Dim objDET As List(Of CLS_FieldValues)
			For Each DET As CLS_DiasInhabilesDETInfo In EntityObject.Detalle
				objDET = New List(Of CLS_FieldValues)
				With DET
					objDET.Add(New CLS_FieldValues("cve42", .Clave, ModEnums.FieldType.FT_CUENTA)) 'Clave
                    objDET.Add(New CLS_FieldValues("fha32", .Fecha, ModEnums.FieldType.FT_DATE)) 'Fecha
                End With
				itemsDetail.Add(objDET)
			Next

			Return Functions.InsertinBook(BookName, objHeader, itemsDetail, CONFIG.SystemConnectionString)
		Catch ex As Exception
			Dim msg As String = String.Format("CLS_DiasInhabilesDAL.Insert: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

	''' <summary>
	''' Keep this field mapping in step with Insert. The record is chosen by EntityObject.Id, which
	''' GetEntityObject fills in when the header row is found.
	''' </summary>
	Public Function Update(ByVal EntityObject As CLS_DiasInhabilesInfo) As Integer
		Try
			If EntityObject Is Nothing Then
				Throw New Exception("No recibí el parámetro de Dias Inhabiles.")
			End If

			'Encabezado
			Dim objHeader As New List(Of CLS_FieldValues)
			With EntityObject
				objHeader.Add(New CLS_FieldValues("txt31", .Descripcion, ModEnums.FieldType.FT_CHAR)) 'Descripcion
                objHeader.Add(New CLS_FieldValues("cve42", .TipoEvento, ModEnums.FieldType.FT_CUENTA)) 'Tipo de Evento
            End With

			'Detalle
			Dim itemsDetail As New List(Of List(Of CLS_FieldValues))
			Dim objDET As List(Of CLS_FieldValues)
			For Each DET As CLS_DiasInhabilesDETInfo In EntityObject.Detalle
				objDET = New List(Of CLS_FieldValues)
				With DET
					objDET.Add(New CLS_FieldValues("cve42", .Clave, ModEnums.FieldType.FT_CUENTA)) 'Clave
                    objDET.Add(New CLS_FieldValues("fha32", .Fecha, ModEnums.FieldType.FT_DATE)) 'Fecha
                End With
				itemsDetail.Add(objDET)
			Next

			' Unlike Insert, the book function also receives the record number, so an entity not
			' loaded through GetEntityObject carries whatever Id it was given.
			Return Functions.UpdateinBook(BookName, objHeader, itemsDetail, EntityObject.Id, CONFIG.SystemConnectionString)
		Catch ex As Exception
			Dim msg As String = String.Format("CLS_DiasInhabilesDAL.Update: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

End Class
End Namespace
