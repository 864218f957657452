' Base of the money class chain; declares no members of its own.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Namespace ZALBENO.Layers
Public Class CLS_DINEROProperties

End Class
End Namespace
