' Holds no members of its own; it only links the money class to its properties class.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Namespace ZALBENO.Layers
Public Class CLS_DINERODataObject
    Inherits CLS_DINEROProperties

End Class


End Namespace
