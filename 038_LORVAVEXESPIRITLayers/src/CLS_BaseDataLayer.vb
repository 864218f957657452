' The clock layer's own base of its data objects (CLS_RelojDataObject, CLS_TrabajadorDataObject,
' CLS_ReporteDataObject, CLS_PeriodoDataObject). Plain SQL runs with named
' parameters, names and values paired by position. 014's LORVAVEX.ESPIRIT.Layers.DAL.CLS_BaseDataLayer is
' another class.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA

Public MustInherit Class CLS_BaseDataLayer

    ''' <summary>
    ''' Read on every call, not once: HandPunchBusinessObject switches [GLOBAL].CONFIG.DbSystem per row.
    ''' </summary>
    Protected Function ConnectionString() As String
        Return [GLOBAL].CONFIG.SystemConnectionString.Trim
    End Function

    Private Sub AgregaParametros(ByVal Cmd As SqlCommand, ByVal ParamNames As String(), ByVal ParamValues As Object())
        If ParamNames Is Nothing Then Exit Sub
        For i As Integer = 0 To ParamNames.Length - 1
            Dim nombre As String = ParamNames(i).Trim
            If Not nombre.StartsWith("@") Then nombre = "@" & nombre
            Dim valor As Object = Nothing
            If ParamValues IsNot Nothing AndAlso i < ParamValues.Length Then valor = ParamValues(i)
            Cmd.Parameters.AddWithValue(nombre, If(valor, DBNull.Value))
        Next
    End Sub

    ''' <summary>Rows affected.</summary>
    Protected Function ExecuteNonQuery(ByVal CommandText As String, ByVal ParamNames As String(), ByVal ParamValues As Object()) As Integer
        Using Conn As New SqlConnection(ConnectionString())
            Using Cmd As New SqlCommand(CommandText, Conn)
                AgregaParametros(Cmd, ParamNames, ParamValues)
                Conn.Open()
                Return Cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>First column of the first row, or Nothing.</summary>
    Protected Function ExecuteScalar(ByVal CommandText As String, ByVal ParamNames As String(), ByVal ParamValues As Object()) As Object
        Using Conn As New SqlConnection(ConnectionString())
            Using Cmd As New SqlCommand(CommandText, Conn)
                AgregaParametros(Cmd, ParamNames, ParamValues)
                Conn.Open()
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>An empty table, not Nothing, when the query gives no rows.</summary>
    Protected Function ExecuteDatatable(ByVal CommandText As String, ByVal ParamNames As String(), ByVal ParamValues As Object()) As DataTable
        Dim R_Table As New DataTable
        Using Conn As New SqlConnection(ConnectionString())
            Using Cmd As New SqlCommand(CommandText, Conn)
                AgregaParametros(Cmd, ParamNames, ParamValues)
                Using Adapter As New SqlDataAdapter(Cmd)
                    Conn.Open()
                    Adapter.Fill(R_Table)
                End Using
            End Using
        End Using
        Return R_Table
    End Function

End Class
