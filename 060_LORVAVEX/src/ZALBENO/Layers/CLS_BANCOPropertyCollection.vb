' A generic list of bank property objects that adds no members of its own.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Collections.Generic
Namespace ZALBENO.Layers
Public Class CLS_BANCOPropertyCollection
    Inherits List(Of CLS_BANCOProperties)
End Class
End Namespace
