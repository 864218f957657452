Imports System.Data.SqlClient
Namespace ZALBENO.Layers
Partial Public Class CLS_BANCO
    Inherits CLS_BANCODataObject

#Region " Build your Business Logic Here "

#End Region

End Class


End Namespace
