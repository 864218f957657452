' Reads and writes the "lista de talentos" book through the eBOOK library. The book has one header
' row keyed by num_doc holding a description, plus detail rows that each hold a description, a
' talent key and a percentage. GetEntityObject builds a CLS_ListaTalentosInfo from both tables,
' and Insert and Update turn the same object back into field lists for InsertinBook or
' UpdateinBook. The column names txt507, txt508, cve259 and num274 must therefore stay in step
' across all three methods. Any failure is logged to the console and rethrown as a new Exception
' that carries only the original message, prefixed with the method name.
Imports System.Data
Imports eBOOK = LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports Common = LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_ListaTalentosDAL

    '+--------------------------------------------------------------------------+
    '+								 Declaraciones								+
    '+--------------------------------------------------------------------------+

    Public Const BookName As String = "lista de talentos"
    Public Const SubSetName As String = "SubSet-lista de talentos"
    Public Const HeaderTableName As String = "dbENC193"
    Public Const DetailTableName As String = "dbDET193"

    ''' <summary>
    ''' Loads document Id with two queries, one on the header table and one on the detail table,
    ''' both filtered by num_doc. When no header row matches, a default object is still returned
    ''' rather than Nothing, and its Detalle is filled from any detail rows that exist.
    ''' </summary>
    Function GetEntityObject(ByVal Id As Integer) As CLS_ListaTalentosInfo

		Try
			' +-----------------------------------------------------------------------+
			' +               Se obtienen los datos del encabezado                    |
			' +-----------------------------------------------------------------------+
			Dim Qry As String
			Dim DA As DataTable
			Dim dbENC As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
			Dim dbDET As String = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

			' Id is an Integer, so the filter is a plain number: Id 42 gives "... where num_doc =
			' 42".
			Qry = String.Format("Select * from {0} where num_doc = {1}", dbENC, Id)
			DA = SqlHelper.ExecuteDatatable(Qry, CONFIG.SystemConnectionString)
			Dim EntityObject As New CLS_ListaTalentosInfo
			If Not DA Is Nothing AndAlso DA.Rows.Count > 0 Then
				' Only the first matching row is read, and a DBNull column falls back to an empty
				' string.
				EntityObject.Id = IIf(IsDBNull(DA.Rows(0)("Num_Doc")), "", DA.Rows(0)("Num_Doc"))

				EntityObject.Descripcion0 = IIf(IsDBNull(DA.Rows(0)("txt507")), "", DA.Rows(0)("txt507"))
			End If

			' The num_doc>0 term means an Id of 0 or below yields no detail rows, even if such
			' rows exist.
			Qry = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", dbDET, Id)
			DA = SqlHelper.ExecuteDatatable(Qry, CONFIG.SystemConnectionString)
			Dim Detalle As New List(Of CLS_ListaTalentosDETInfo)

			If Not DA Is Nothing AndAlso DA.Rows.Count > 0 Then
				Dim DETInfo As CLS_ListaTalentosDETInfo
				For Each DR As DataRow In DA.Rows
					DETInfo = New CLS_ListaTalentosDETInfo

					' DBNull in any of the three detail columns becomes 0, including the
					' description column.
					DETInfo.Descripcion2 = IIf(IsDBNull(DR("txt508")), 0, DR("txt508"))
					DETInfo.Talento = IIf(IsDBNull(DR("cve259")), 0, DR("cve259"))
					DETInfo.Porcentaje = IIf(IsDBNull(DR("num274")), 0, DR("num274"))
					' Rows are appended to the object's own Detalle list, in whatever order the
					' database returns them, because the query has no ORDER BY.
					EntityObject.Detalle.Add(DETInfo)
				Next
			End If

			Return EntityObject
		Catch ex As Exception
			Dim msg As String = String.Format("CLS_ListaTalentosDAL.GetEntityObject: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try

	End Function
	''' <summary>
	''' Inserts a new document and returns the Integer produced by InsertinBook. A Nothing argument
	''' is rejected before any field list is built.
	''' </summary>
	Function Insert(ByVal EntityObject As CLS_ListaTalentosInfo) As Integer

		Try
			If EntityObject Is Nothing Then
				Throw New Exception("No recibí un parámetro valido para Lista de Talentos.")
			End If

			'	************************************ Encabezado del libro de Lista de Talentos **********************
			Dim HdrFields As New List(Of Common.CLS_FieldValues)
			With EntityObject
				HdrFields.Add(New Common.CLS_FieldValues("txt507", .Descripcion0))
			End With

			'	************************************ Detalle del libro de Lista de Talentos **********************
			Dim DetailList As New List(Of List(Of Common.CLS_FieldValues))
			' Each detail item becomes its own field list, so DetailList holds one inner list per
			' row, in Detalle order. A Detalle of Nothing makes For Each throw, and the Catch
			' rewraps that error.
			For Each DetInfo As CLS_ListaTalentosDETInfo In EntityObject.Detalle
				Dim DetFields As New List(Of Common.CLS_FieldValues)
				With DetInfo
					DetFields.Add(New Common.CLS_FieldValues("txt508", .Descripcion2))
					' cve259 is tagged as a database key and num274 as a money value, while txt508
					' uses the constructor's default field type.
					DetFields.Add(New Common.CLS_FieldValues("cve259", .Talento, eBOOK.DataLayer.ModEnums.FieldType.tfDatabaseKey))
					DetFields.Add(New Common.CLS_FieldValues("num274", .Porcentaje,eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))

				End With
				DetailList.Add(DetFields)
			Next

			Return eBOOK.DataLayer.Functions.InsertinBook(BookName, HdrFields, DetailList, CONFIG.SystemConnectionString)

		Catch ex As Exception
            Dim msg As String = String.Format("CLS_ListaTalentosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same field lists as Insert but rewrites the existing document .Id. That Id is
    ''' converted with CLng, so it must be numeric.
    ''' </summary>
    Function Update(ByVal EntityObject As CLS_ListaTalentosInfo) As Integer

        Try
            If EntityObject Is Nothing Then
                Throw New Exception("No recibí un parámetro valido para Lista de Talentos.")
            End If

            With EntityObject
                '	************************************ Encabezado del libro de Lista de Talentos **********************
                Dim HdrFields As New List(Of Common.CLS_FieldValues)
                With EntityObject
                    HdrFields.Add(New Common.CLS_FieldValues("txt507", .Descripcion0))
                End With

                '	************************************ Detalle del libro de Lista de Talentos **********************
                Dim DetailList As New List(Of List(Of Common.CLS_FieldValues))
                For Each DetInfo As CLS_ListaTalentosDETInfo In EntityObject.Detalle
                    Dim DetFields As New List(Of Common.CLS_FieldValues)

                    With DetInfo
                        DetFields.Add(New Common.CLS_FieldValues("txt508", .Descripcion2))
                        DetFields.Add(New Common.CLS_FieldValues("cve259", .Talento, eBOOK.DataLayer.ModEnums.FieldType.tfDatabaseKey))
                        DetFields.Add(New Common.CLS_FieldValues("num274", .Porcentaje, eBOOK.DataLayer.ModEnums.FieldType.tfMoneyType))
                    End With
                    DetailList.Add(DetFields)
                Next

                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, HdrFields, DetailList, CLng(.Id), CONFIG.SystemConnectionString)
            End With
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ListaTalentosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
