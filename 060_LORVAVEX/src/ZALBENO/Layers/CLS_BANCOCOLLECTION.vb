Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Namespace ZALBENO.Layers
Partial Public Class CLS_BANCOCOLLECTION
    Inherits CLS_BANCOPROPERTYCOLLECTION
End Class
End Namespace
