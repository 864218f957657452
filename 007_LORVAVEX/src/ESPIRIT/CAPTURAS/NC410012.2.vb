Imports System.Data.SqlClient
Imports System.Math
Namespace ESPIRIT.CAPTURAS
Partial Public Class NC410012
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Auto-properties with no validation; each stays Nothing until assigned, so code reading them
    ''' must handle Nothing.
    ''' </summary>
    Public Property CveEmpresa As String
    Public Property CveSucursal As String
    Public Property Operacion As String
    Public Property usuario As String

End Class
End Namespace
