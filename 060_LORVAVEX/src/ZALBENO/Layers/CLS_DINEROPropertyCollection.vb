' A generic list of money property objects that adds no members of its own.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Collections.Generic
Namespace ZALBENO.Layers
Public Class CLS_DINEROPropertyCollection
    Inherits List(Of CLS_DINEROProperties)
End Class
End Namespace
