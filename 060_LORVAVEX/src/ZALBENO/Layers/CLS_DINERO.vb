Imports System.Data.SqlClient
Namespace ZALBENO.Layers
Partial Public Class CLS_DINERO
    Inherits CLS_DINERODataObject

#Region " Build your Business Logic Here "

#End Region

End Class


End Namespace
