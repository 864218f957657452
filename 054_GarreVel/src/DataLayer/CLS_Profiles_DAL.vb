' Holds the header and detail table names used for profiles.
Namespace DataLayer
	Public Class CLS_Profiles_DAL
		Public Const HeaderTableName As String = "dbPefiles"

		Public Const DetailsTableName As String = "dbPERFILES_DET"

	End Class
End Namespace
