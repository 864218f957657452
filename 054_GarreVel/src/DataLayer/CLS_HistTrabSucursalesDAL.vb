' Reads and writes one record of the "Hist Trab Sucursales" book, made of a header row and its
' detail rows, by mapping CLS_HistTrabSucursalesInfo and its Detalle list of
' CLS_HistTrabSucursalesDETInfo to database columns. GetEntityObject looks up the book's header
' and detail table names through Functions, then runs two SELECTs filtered by num_doc. Insert and
' Update build one CLS_FieldValues list for the header and one list per detail row, then pass them
' to InsertinBook or UpdateinBook, which do the writing. Every method uses
' CONFIG.SystemConnectionString and logs any error to the console before rethrowing it. The
' column-to-property mapping has to match across all three methods, or a value saved by one will
' not be read back by another.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess

Imports GarreVel.EntityObjects
Imports System.Collections.Generic

#End Region

Namespace DataLayer

	Public Class CLS_HistTrabSucursalesDAL

#Region "Variables"

		''' <summary>
		''' BookName is the key passed to every Functions call, so it decides which tables are read
		''' and written.
		''' </summary>
		Public Const BookName As String = "Hist Trab Sucursales"
		Public Const SubSetName As String = "SubSet-Hist Trab Sucursales"

		Public Const HeaderTableName As String = "dbENC121"
		Public Const DetailTableName As String = "dbDET121"

#End Region

#Region " GetEntityObject "

		Public Function GetEntityObject(Id As Integer) As CLS_HistTrabSucursalesInfo

			Try
				Dim dtDatos As DataTable
				' This local shadows the class constant of the same name; the table names come
				' from a lookup keyed by BookName.
				Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
				Dim detTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

				dtDatos = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id), CONFIG.SystemConnectionString)
				Dim ORec As New CLS_HistTrabSucursalesInfo
				' If no header row matches, ORec keeps its default property values and the detail
				' query still runs; only the first row is read when several match.
				If Not dtDatos Is Nothing AndAlso dtDatos.Rows.Count > 0 Then
					' A DBNull column falls back to an empty string. IIf evaluates both arguments,
					' so the row value is read even when it is null.
					ORec.Id = IIf(IsDBNull(dtDatos.Rows(0)("Num_Doc")), "", dtDatos.Rows(0)("Num_Doc"))
					ORec.Sucursal = IIf(IsDBNull(dtDatos.Rows(0)("txt288")), "", dtDatos.Rows(0)("txt288"))
					ORec.FechaIngreso = IIf(IsDBNull(dtDatos.Rows(0)("fha289")), "", dtDatos.Rows(0)("fha289"))
					ORec.FechaFinContrato = IIf(IsDBNull(dtDatos.Rows(0)("fha290")), "", dtDatos.Rows(0)("fha290"))
					ORec.TipoDeMovimiento = IIf(IsDBNull(dtDatos.Rows(0)("txt291")), "", dtDatos.Rows(0)("txt291"))
					ORec.ClaveTrabajador = IIf(IsDBNull(dtDatos.Rows(0)("cve176")), "", dtDatos.Rows(0)("cve176"))
					ORec.ClaveEmpresa = IIf(IsDBNull(dtDatos.Rows(0)("clave_empresa")), "", dtDatos.Rows(0)("clave_empresa"))
				End If

				' The num_doc>0 condition means an Id of 0 or below returns no detail rows, even
				' if such rows exist.
				dtDatos = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", detTableName, Id), CONFIG.SystemConnectionString)
				Dim RecordsList As New List(Of CLS_HistTrabSucursalesDETInfo)
				Dim ORecDet As CLS_HistTrabSucursalesDETInfo

				If Not dtDatos Is Nothing AndAlso dtDatos.Rows.Count > 0 Then
					For Each dr As DataRow In dtDatos.Rows
						ORecDet = New CLS_HistTrabSucursalesDETInfo

						' In detail rows a DBNull column falls back to 0, not to the empty string
						' used for the header.
						ORecDet.txt288 = IIf(IsDBNull(dr("txt288")), 0, dr("txt288"))
						ORecDet.fha289 = IIf(IsDBNull(dr("fha289")), 0, dr("fha289"))
						ORecDet.fha290 = IIf(IsDBNull(dr("fha290")), 0, dr("fha290"))
						ORecDet.txt291 = IIf(IsDBNull(dr("txt291")), 0, dr("txt291"))
						' The detail FechaIngreso and FechaFinContrato come from fha516 and
						' fha517. The header uses fha289 and fha290 instead, and the detail keeps
						' those two under their raw column names.
						ORecDet.FechaIngreso = IIf(IsDBNull(dr("fha516")), 0, dr("fha516"))
						ORecDet.FechaFinContrato = IIf(IsDBNull(dr("fha517")), 0, dr("fha517"))

						' In the detail, Sucursal and TipoDeMovimiento read the relation columns
						' cve265 and cve266, not the txt288 and txt291 text columns used in the
						' header.
						ORecDet.Sucursal = IIf(IsDBNull(dr("cve265")), 0, dr("cve265"))
						ORecDet.TipoDeMovimiento = IIf(IsDBNull(dr("cve266")), 0, dr("cve266"))
						ORecDet.MotivoDeCambio = IIf(IsDBNull(dr("txt581")), 0, dr("txt581"))
						ORecDet.Descripcion = IIf(IsDBNull(dr("descripcion")), 0, dr("descripcion"))

						' Rows are appended in whatever order the query returns them, because the
						' SELECT has no ORDER BY.
						ORec.Detalle.Add(ORecDet)
					Next

				End If

				Return ORec
			Catch ex As Exception
				' The new exception carries only the message text, so the original exception type
				' and stack trace are lost to callers.
				Dim msg As String = String.Format("CLS_HistTrabSucursalesDAL.GetEntityObject: {0}", ex.Message)
				Console.WriteLine(msg)
				Throw New Exception(msg)
			End Try

		End Function

#End Region

#Region "Insertar"

		''' <summary>
		''' Returns whatever InsertinBook returns, after mapping the header and every detail row to
		''' the same columns GetEntityObject reads.
		''' </summary>
		Public Function Insert(EntityObject As CLS_HistTrabSucursalesInfo) As Integer
			Try
				If EntityObject IsNot Nothing Then
					Dim EncCampos As New List(Of CLS_FieldValues)

					With EntityObject
						' Fields built without a type argument take CLS_FieldValues' default type.
						' Dates are tagged Date and keys are tagged Relation1.
						EncCampos.Add(New CLS_FieldValues("txt288", .Sucursal))
						EncCampos.Add(New CLS_FieldValues("fha289", .FechaIngreso, ModEnums.FieldType.Date))
						EncCampos.Add(New CLS_FieldValues("fha290", .FechaFinContrato, ModEnums.FieldType.Date))
						EncCampos.Add(New CLS_FieldValues("txt291", .TipoDeMovimiento))
						EncCampos.Add(New CLS_FieldValues("cve176", .ClaveTrabajador, ModEnums.FieldType.Relation1))
						EncCampos.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.Relation1))
					End With

					' Holds one inner list per detail row. An empty Detalle gives an empty list,
					' and the header is still inserted.
					Dim Renglones As New List(Of List(Of CLS_FieldValues))

					For Each det As CLS_HistTrabSucursalesDETInfo In EntityObject.Detalle
						Dim DetCampos As New List(Of CLS_FieldValues)
						With det
							DetCampos.Add(New CLS_FieldValues("txt288", .txt288))
							DetCampos.Add(New CLS_FieldValues("fha289", .fha289, ModEnums.FieldType.Date))
							DetCampos.Add(New CLS_FieldValues("fha290", .fha290, ModEnums.FieldType.Date))
							DetCampos.Add(New CLS_FieldValues("txt291", .txt291))
							DetCampos.Add(New CLS_FieldValues("fha516", .FechaIngreso, ModEnums.FieldType.Date))
							DetCampos.Add(New CLS_FieldValues("fha517", .FechaFinContrato, ModEnums.FieldType.Date))
							DetCampos.Add(New CLS_FieldValues("cve265", .Sucursal, ModEnums.FieldType.Relation1))
							DetCampos.Add(New CLS_FieldValues("cve266", .TipoDeMovimiento, ModEnums.FieldType.Relation1))
							DetCampos.Add(New CLS_FieldValues("txt581", .MotivoDeCambio))
							DetCampos.Add(New CLS_FieldValues("descripcion", .Descripcion))
						End With

						Renglones.Add(DetCampos)
					Next

					Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, EncCampos, Renglones, CONFIG.SystemConnectionString)
				Else
					' This exception is caught by the Catch below and rethrown, so the caller sees
					' it prefixed with "CLS_HistTrabSucursalesDAL.Insert: ".
					Throw New Exception("No recibí un parámetro valido para HistTrabSucursales.")
				End If
			Catch ex As Exception
				Dim msg As String = String.Format("CLS_HistTrabSucursalesDAL.Insert: {0}", ex.Message)
				Console.WriteLine(msg)
				Throw New Exception(msg)

			End Try


		End Function
#End Region

#Region "Actualizar"
		''' <summary>
		''' Uses the same column mapping as Insert, but identifies the record to change by
		''' EntityObject.Id and returns UpdateinBook's result.
		''' </summary>
		Public Function Update(EntityObject As CLS_HistTrabSucursalesInfo) As Integer
			Try
				If EntityObject IsNot Nothing Then
					With EntityObject
						Dim enc As New List(Of CLS_FieldValues)
						With EntityObject
							enc.Add(New CLS_FieldValues("txt288", .Sucursal))
							enc.Add(New CLS_FieldValues("fha289", .FechaIngreso, ModEnums.FieldType.Date))
							enc.Add(New CLS_FieldValues("fha290", .FechaFinContrato, ModEnums.FieldType.Date))
							enc.Add(New CLS_FieldValues("txt291", .TipoDeMovimiento))
							enc.Add(New CLS_FieldValues("cve176", .ClaveTrabajador, ModEnums.FieldType.Relation1))
							enc.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.Relation1))
						End With

						Dim det As New List(Of List(Of CLS_FieldValues))

						For Each detalleInfo As CLS_HistTrabSucursalesDETInfo In EntityObject.Detalle()
							Dim DetInfo As New List(Of CLS_FieldValues)
							With detalleInfo
								DetInfo.Add(New CLS_FieldValues("txt288", .txt288))
								DetInfo.Add(New CLS_FieldValues("fha289", .fha289, ModEnums.FieldType.Date))
								DetInfo.Add(New CLS_FieldValues("fha290", .fha290, ModEnums.FieldType.Date))
								DetInfo.Add(New CLS_FieldValues("txt291", .txt291))
								DetInfo.Add(New CLS_FieldValues("fha516", .FechaIngreso, ModEnums.FieldType.Date))
								DetInfo.Add(New CLS_FieldValues("fha517", .FechaFinContrato, ModEnums.FieldType.Date))
								DetInfo.Add(New CLS_FieldValues("cve265", .Sucursal, ModEnums.FieldType.Relation1))
								DetInfo.Add(New CLS_FieldValues("cve266", .TipoDeMovimiento, ModEnums.FieldType.Relation1))
								DetInfo.Add(New CLS_FieldValues("txt581", .MotivoDeCambio))
								DetInfo.Add(New CLS_FieldValues("descripcion", .Descripcion))

							End With

							det.Add(DetInfo)
						Next
						' Here .Id belongs to EntityObject, because the inner With has already
						' ended; it is the num_doc key that GetEntityObject filters on.
						Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, enc, det, .Id, CONFIG.SystemConnectionString)
					End With
				Else
					' Caught by the Catch below and rethrown with the
					' "CLS_HistTrabSucursalesDAL.Update: " prefix.
					Throw New Exception("No recibí un parámetro valido para HistTrabSucursales.")
				End If

			Catch ex As Exception
				Dim msg As String = String.Format("CLS_HistTrabSucursalesDAL.Update: {0}", ex.Message)
				Console.WriteLine(msg)
				Throw New Exception(msg)
			End Try
		End Function
#End Region

	End Class

End Namespace
