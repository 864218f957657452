' Runs the SQL script held in the dtENC_ESCOLARIDAD project resource as a non-query on the system
' connection; the book, subset and detail names are left empty.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_dtENC_ESCOLARIDADDAL
	Public Const BookName As String = ""
	Public Const SubSetName As String = ""
	Public Const HeaderTableName As String = "dtENC_ESCOLARIDAD"
	Public Const DetailTableName As String = ""

	Public Function CreaEstructura() As Boolean
		Try
			SqlHelper.ExecuteNonQuery(My.Resources.dtENC_ESCOLARIDAD, CONFIG.SystemConnectionString)
			Return True
		Catch ex As Exception
			Dim msg As String
			msg = String.Format("CLS_dtENC_ESCOLARIDADDAL.CreaEstructura: {0}", ex.Message)
			' The original exception is kept as the inner exception, so the method either returns
			' True or throws, and never returns False.
			Throw New Exception(msg, ex)
		End Try
	End Function

End Class
End Namespace
