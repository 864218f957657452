Imports System.Data.SqlClient

Namespace DataAccess
    ''' <summary>
    ''' Conexión, comando y adaptador listos para que un formulario lea y guarde una tabla
    ''' (SetConnection_, SetDataAdapter_, DataAdapter.Fill / Update).
    ''' </summary>
    Public Class CLS_DATA

        Public Property Connection As SqlConnection
        Public Property Command As SqlCommand
        Public Property DataAdapter As SqlDataAdapter

        Public Sub New()
            Command = New SqlCommand
        End Sub

        Public Sub SetConnection_(ByVal cCONN As String)
            Connection = New SqlConnection(cCONN)
            Command.Connection = Connection
        End Sub

        ''' <summary>Adaptador con la consulta dada; Update genera INSERT/UPDATE/DELETE con SqlCommandBuilder.</summary>
        Public Sub SetDataAdapter_(ByVal cSQL As String)
            DataAdapter = New SqlDataAdapter(cSQL, Connection)
            Dim builder As New SqlCommandBuilder(DataAdapter)
        End Sub

    End Class
End Namespace
