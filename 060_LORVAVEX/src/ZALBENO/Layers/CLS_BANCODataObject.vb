' Holds no members of its own; it only links the bank class to its properties class.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Namespace ZALBENO.Layers
Public Class CLS_BANCODataObject
    Inherits CLS_BANCOProperties

End Class


End Namespace
