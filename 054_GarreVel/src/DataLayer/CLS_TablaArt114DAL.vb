' Loads, inserts and updates a header-and-detail record of the "Tabla Art. 114" book. Reading
' first looks up the actual header and detail table names from the book name. It then reads the
' header row for the document number and adds every matching detail row to the entity's Detalle
' list. Insert and Update work the other way. They flatten the entity into three header fields
' plus one four-field list per detail item, and hand these to InsertinBook or UpdateinBook under
' the same book name. Column names (txt68, cve75, num51, num137 to num140) must match between the
' read and write paths, because what is written is read back by the same names.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.ENTITIES.EnumProcesses
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.ENTITIES.EnumDataFields
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessFacade.ModEnums

Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports GarreVel.EntityObjects
Imports FieldType = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType

Namespace DataLayer
	''' <summary>
	''' Has no fields. Each method works only from its argument, the constants below and
	''' SystemConnectionString, so one instance can serve any number of calls.
	''' </summary>
	Public Class CLS_TablaArt114DAL

#Region "CTES. Y VARS."

		''' <summary>
		''' BookName is the key that every method here passes to the table-name lookups and to
		''' InsertinBook/UpdateinBook, so changing its text changes where all reads and writes go.
		''' </summary>
		Public Const BookName As String = "Tabla Art. 114"
		Public Const SubSetName As String = "SubSet-Tabla Art. 114"
		Public Const HeaderTableName As String = "dbENC64"
		Public Const DetailTableName As String = "dbDET64"

#End Region

#Region "METODOS DE ACCESO A DATOS"

		'------------------------------------------------------------------------------------------------------------------------	
		''' <summary>
		''' Returns an entity filled with data of current selected record
		''' </summary>
		''' <returns>Entity loaded with data</returns>
		''' <remarks></remarks>
		Public Function GetEntityObject(Id As Integer) As CLS_TablaArt114Info

			Try
				' Table names are looked up from BookName on each call. They are not taken from
				' HeaderTableName or DetailTableName.
				Dim _HeaderTable As String = GetHeaderTableName(BookName, SystemConnectionString)
				Dim _DetailTable As String = GetDetailTableName(BookName, SystemConnectionString)

				'XXX: Lectura de encabezado
				Dim _dt As DataTable = ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", _HeaderTable, Id), SystemConnectionString)

				' The entity is created before the header row is checked, so an Id with no header
				' row yields an entity with default values, not Nothing.
				Dim _Entity As CLS_TablaArt114Info = New CLS_TablaArt114Info

				' Only the first row is read. Id is formatted into the SQL as an integer, so
				' num_doc is expected to identify a single header.
				If (Not _dt Is Nothing) AndAlso _dt.Rows.Count > 0 Then

					_Entity.Id = CInt(IIf(IsDBNull(_dt.Rows(0).Item("Num_Doc")), "", _dt.Rows(0).Item("Num_Doc")))
					' A NULL text column becomes an empty string, and a NULL num51 becomes 0
					' further down.
					_Entity.Descripcion = CStr(IIf(IsDBNull(_dt.Rows(0).Item("txt68")), "", _dt.Rows(0).Item("txt68")))
					_Entity.Clave = CStr(IIf(IsDBNull(_dt.Rows(0).Item("cve75")), "", _dt.Rows(0).Item("cve75")))
					_Entity.Subsidio = CDbl(IIf(IsDBNull(_dt.Rows(0).Item("num51")), 0, _dt.Rows(0).Item("num51")))

				End If

				'XXX:Lectura del detalle
				_dt = ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", _DetailTable, Id), SystemConnectionString)

				Dim _EntityDet As List(Of CLS_TablaArt114DETInfo) = New List(Of CLS_TablaArt114DETInfo)
				Dim _ObjDet As CLS_TablaArt114DETInfo

				'Iteracion de los registros para llenar el detalle 
				If (Not _dt Is Nothing) AndAlso _dt.Rows.Count > 0 Then

					' The detail query also requires num_doc>0. For Id = 0 or a negative Id, no
					' detail rows are read, even if a header row with that num_doc exists.
					For Each dr As DataRow In _dt.Rows

						_ObjDet = New CLS_TablaArt114DETInfo
						' Each NULL amount column becomes 0. For example, a row with num137 NULL
						' and num138 = 5000 gives LimInferior 0 and LimSuperior 5000.
						_ObjDet.LimInferior = CDbl(IIf(IsDBNull(dr("num137")), 0, dr("num137")))
						_ObjDet.LimSuperior = CDbl(IIf(IsDBNull(dr("num138")), 0, dr("num138")))
						_ObjDet.CuotaFija = CDbl(IIf(IsDBNull(dr("num139")), 0, dr("num139")))
						_ObjDet.PorcExedente = CDbl(IIf(IsDBNull(dr("num140")), 0, dr("num140")))
						' Detail items are appended in the order the query returns them, and the
						' query has no ORDER BY. Detalle is added to without being created here,
						' so a new entity must already supply the list.
						_Entity.Detalle.Add(_ObjDet)

					Next

				End If

				Return _Entity

			Catch ex As Exception
				' Any failure is written to the console and rethrown as a plain Exception. Its
				' message is prefixed with the class and method, e.g.
				' "CLS_TablaArt114DAL.GetEntityObject: " followed by the original message.
				Dim _Message As String = String.Format("CLS_TablaArt114DAL.GetEntityObject: {0}", ex.Message)
				Console.WriteLine(_Message)
				Throw New Exception(_Message)
			End Try


		End Function

		'------------------------------------------------------------------------------------------------------------------------	
		''' <summary>
		''' Inserts the selected entity to database. It inserts header and detail
		''' </summary>
		''' <returns>Inserted Id of created record or First id of array of created record for batch insert. If ret=0 then nothing was created -> Error</returns>
		''' <remarks></remarks>
		Public Function Insert(ByVal EntityObject As CLS_TablaArt114Info) As Integer

			Try
				' A Nothing argument raises an exception here. The Catch below then rewraps it
				' with the "CLS_TablaArt114DAL.Insert: " prefix.
				If EntityObject Is Nothing Then
					Throw New Exception("No recibí un parámetro valido para TablaArt114.")
				End If

				'XXX: Fieldvalues del Encabezado
				Dim _HeaderFields As New List(Of CLS_FieldValues)

				With EntityObject
					' The header list holds only the three data columns, no num_doc. The column
					' names match those GetEntityObject reads back.
					_HeaderFields.Add(New CLS_FieldValues("txt68", .Descripcion, FieldType.Texto))
					_HeaderFields.Add(New CLS_FieldValues("cve75", .Clave, FieldType.Numerico))
					_HeaderFields.Add(New CLS_FieldValues("num51", .Subsidio, FieldType.Importe))
				End With

				'XXX: Fieldvalues de detarray
				Dim _DetailFields As New List(Of List(Of CLS_FieldValues))
				Dim _OneRowDet As List(Of CLS_FieldValues)

				' Builds one inner list of four fields per detail item, in Detalle order. An empty
				' Detalle gives an empty outer list, so only the header values are sent.
				For Each Det As CLS_TablaArt114DETInfo In EntityObject.Detalle
					_OneRowDet = New List(Of CLS_FieldValues)
					With Det
						_OneRowDet.Add(New CLS_FieldValues("num137", .LimInferior, FieldType.Importe))
						_OneRowDet.Add(New CLS_FieldValues("num138", .LimSuperior, FieldType.Importe))
						_OneRowDet.Add(New CLS_FieldValues("num139", .CuotaFija, FieldType.Importe))
						_OneRowDet.Add(New CLS_FieldValues("num140", .PorcExedente, FieldType.Importe))
					End With
					_DetailFields.Add(_OneRowDet)
				Next

				Return InsertinBook(BookName, _HeaderFields, _DetailFields, SystemConnectionString)

			Catch ex As Exception
				Dim _Message As String = String.Format("CLS_TablaArt114DAL.Insert: {0}", ex.Message)
				Console.WriteLine(_Message)
				Throw New Exception(_Message)
			End Try

		End Function
		'------------------------------------------------------------------------------------------------------------------------	
		'------------------------------------------------------------------------------------------------------------------------	
		''' <summary>
		''' Updates current record in database. It updates the header and the detail.
		''' </summary>
		''' <returns>Number of affected rows. If =0 then nothing was updated -> Error</returns>
		''' <remarks></remarks>
		Public Function Update(ByVal EntityObject As CLS_TablaArt114Info) As Integer

			Try
				If EntityObject Is Nothing Then
					Throw New Exception("No recibí un parámetro valido para TablaArt114.")
				End If

				' Builds the same field lists as Insert. The difference is that .Id is passed to
				' UpdateinBook to choose the record, so the entity should carry the Id that
				' GetEntityObject loaded.
				With EntityObject
					'XXX:  VALORES DEL ENCABEZADO
					Dim _HeaderFields As New List(Of CLS_FieldValues)


					_HeaderFields.Add(New CLS_FieldValues("txt68", .Descripcion, FieldType.Texto))
					_HeaderFields.Add(New CLS_FieldValues("cve75", .Clave, FieldType.Numerico))
					_HeaderFields.Add(New CLS_FieldValues("num51", .Subsidio, FieldType.Importe))

					'XXX:  VALORES DEL DETALLE
					Dim _DetailFields As New List(Of List(Of CLS_FieldValues))

					Dim _OneRowDet As List(Of CLS_FieldValues)

					For Each Det As CLS_TablaArt114DETInfo In EntityObject.Detalle
						_OneRowDet = New List(Of CLS_FieldValues)
						With Det
							_OneRowDet.Add(New CLS_FieldValues("num137", .LimInferior, FieldType.Importe))
							_OneRowDet.Add(New CLS_FieldValues("num138", .LimSuperior, FieldType.Importe))
							_OneRowDet.Add(New CLS_FieldValues("num139", .CuotaFija, FieldType.Importe))
							_OneRowDet.Add(New CLS_FieldValues("num140", .PorcExedente, FieldType.Importe))
						End With
						_DetailFields.Add(_OneRowDet)
					Next

					'XXX: LLAMADA PARA  ACTUALIZAR LOS DATOS EN LA BASE DE DATOS 
					Return UpdateinBook(BookName, _HeaderFields, _DetailFields, .Id, SystemConnectionString)

				End With

			Catch ex As Exception
				' Failures are logged and rewrapped the same way as in the other methods, with the
				' "CLS_TablaArt114DAL.Update: " prefix.
				Dim _Message As String = String.Format("CLS_TablaArt114DAL.Update: {0}", ex.Message)
				Console.WriteLine(_Message)
				Throw New Exception(_Message)
			End Try

		End Function
		'------------------------------------------------------------------------------------------------------------------------	
#End Region

	End Class
End Namespace
