' Reads and writes the federal-entity book, which has a header row only: a key, a name, a code, a
' percentage and two country columns. GetEntityObject looks up the header table from the book name
' and copies the row that matches the document number onto the entity. Insert and Update turn the
' entity into a list of column, value and field-type entries and pass it to Functions.InsertinBook
' with no detail list. Failures are written to the console and rethrown with a class and method
' prefix.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_EntidadFederativaDAL
    Public Const BookName As String = "Entidad Federativa"
    Public Const SubSetName As String = "SubSet-Entidad Federativa"
    Public Const HeaderTableName As String = "dbENC194"
    Public Const DetailTableName As String = "dbDET194"


    ''' <summary>
    ''' Id is read back from the row's Num_Doc column instead of from the parameter. When no row
    ''' matches, the new entity is returned as constructed.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_EntidadFederativaInfo
        Try
            Dim strHeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim dt As DataTable

            'Encabezado
            dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", strHeaderTableName, Id), CONFIG.SystemConnectionString)
            Dim obj As New CLS_EntidadFederativaInfo
            If (Not dt Is Nothing) AndAlso (dt.Rows.Count > 0) Then
                With obj
                    ' Every null column is replaced with an empty string before it is assigned.
                    .Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    .ClaveEntidad = IIf(IsDBNull(dt.Rows(0)("cve269")), "", dt.Rows(0)("cve269"))
                    .EntidadFederativa = IIf(IsDBNull(dt.Rows(0)("txt534")), "", dt.Rows(0)("txt534"))
                    .Codigo = IIf(IsDBNull(dt.Rows(0)("cve270")), "", dt.Rows(0)("cve270"))
                    .Porcentaje = IIf(IsDBNull(dt.Rows(0)("porcentaje")), "", dt.Rows(0)("porcentaje"))
                    .Pais = IIf(IsDBNull(dt.Rows(0)("PAIS")), "", dt.Rows(0)("PAIS"))
                    .PaisSAT = IIf(IsDBNull(dt.Rows(0)("PAIS_SAT")), "", dt.Rows(0)("PAIS_SAT"))
                End With
            End If

            Return obj
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_EntidadFederativaDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

	Public Function Insert(ByVal EntityObject As CLS_EntidadFederativaInfo) As Integer
		Try
			If EntityObject Is Nothing Then
				Throw New Exception("No recibí el parámetro de EntidadFederativa.")
			End If

			'Encabezado
			Dim objHeader As New List(Of CLS_FieldValues)
			' Porcentaje is sent as a currency field and the two key columns as account fields;
			' the order and types match Update.
			With EntityObject
				objHeader.Add(New CLS_FieldValues("cve269",            .ClaveEntidad  ,  ModEnums.FieldType.FT_CUENTA)) 'ClaveEntidad
				objHeader.Add(New CLS_FieldValues("txt534",            .EntidadFederativa,  ModEnums.FieldType.FT_CHAR)) 'EntidadFederativa
				objHeader.Add(New CLS_FieldValues("cve270",            .Codigo,  ModEnums.FieldType.FT_CUENTA)) 'Codigo
				objHeader.Add(New CLS_FieldValues("porcentaje",        .Porcentaje,  ModEnums.FieldType.FT_CURRENCY)) 'Porcentaje
				objHeader.Add(New CLS_FieldValues("PAIS",			   .Pais,  ModEnums.FieldType.FT_CHAR)) 'Pais
				objHeader.Add(New CLS_FieldValues("PAIS_SAT",		   .PaisSAT,  ModEnums.FieldType.FT_CHAR)) 'PaisSAT
			End With

			' The detail list is Nothing because this book is written as a header row only.
			Return Functions.InsertinBook(BookName, objHeader, Nothing, CONFIG.SystemConnectionString)
		Catch ex As Exception
			Dim msg As String = String.Format("CLS_EntidadFederativaDAL.Insert: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

	''' <summary>
	''' Builds the same six header entries as Insert and hands them to the same InsertinBook call,
	''' so any column change must be made in both.
	''' </summary>
	Public Function Update(ByVal EntityObject As CLS_EntidadFederativaInfo) As Integer
		Try
			If EntityObject Is Nothing Then
				Throw New Exception("No recibí el parámetro de EntidadFederativa.")
			End If

			'Encabezado
			Dim objHeader As New List(Of CLS_FieldValues)
			With EntityObject
				objHeader.Add(New CLS_FieldValues("cve269",            .ClaveEntidad  ,  ModEnums.FieldType.FT_CUENTA)) 'ClaveEntidad
				objHeader.Add(New CLS_FieldValues("txt534",            .EntidadFederativa,  ModEnums.FieldType.FT_CHAR)) 'EntidadFederativa
				objHeader.Add(New CLS_FieldValues("cve270",            .Codigo,  ModEnums.FieldType.FT_CUENTA)) 'Codigo
				objHeader.Add(New CLS_FieldValues("porcentaje",        .Porcentaje,  ModEnums.FieldType.FT_CURRENCY)) 'Porcentaje
				objHeader.Add(New CLS_FieldValues("PAIS",			   .Pais,  ModEnums.FieldType.FT_CHAR)) 'Pais
				objHeader.Add(New CLS_FieldValues("PAIS_SAT",		   .PaisSAT,  ModEnums.FieldType.FT_CHAR)) 'PaisSAT
			End With

			Return Functions.InsertinBook(BookName, objHeader, Nothing, CONFIG.SystemConnectionString)
		Catch ex As Exception
			Dim msg As String = String.Format("CLS_EntidadFederativaDAL.Insert: {0}", ex.Message)
			Console.WriteLine(msg)
			Throw New Exception(msg)
		End Try
	End Function

End Class
End Namespace
