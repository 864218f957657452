Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Namespace ZALBENO.Layers
Partial Public Class CLS_DINEROCOLLECTION
    Inherits CLS_DINEROPROPERTYCOLLECTION
End Class
End Namespace
