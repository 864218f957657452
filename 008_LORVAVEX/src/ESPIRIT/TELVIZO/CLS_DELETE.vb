' Deletes movement rows from dbENC32 through one shared method. It opens its own connection, runs
' a parameterized DELETE and shows any exception in a MessageBox.
Imports System.Data.SqlClient

Namespace ESPIRIT.TELVIZO
Public Class CLS_DELETE

    Public Shared Function DeleteHistorialMovimientosBar_(CLAVE, MOVIMIENTO, NUMERO)
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.Text
            ' Removes every row that matches all three values. The method declares no return type
            ' and returns Nothing.
            oCmd.CommandText = "DELETE FROM dbENC32 WHERE Clave = @CLAVE AND TipoMov = @MOVIMIENTO AND NoBotella = @NUMERO "
            oCmd.Parameters.AddWithValue("@CLAVE", "" & CLAVE)
            oCmd.Parameters.AddWithValue("@MOVIMIENTO", "" & MOVIMIENTO)
            oCmd.Parameters.AddWithValue("@NUMERO", "" & NUMERO)

            oCmd.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("DeleteHistorialMovimientosBar_ : " & ex.Message)
        Finally
            ' These null checks let the Finally block run even when the connection was never
            ' created.
            If oConn IsNot Nothing Then oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

End Class
End Namespace
