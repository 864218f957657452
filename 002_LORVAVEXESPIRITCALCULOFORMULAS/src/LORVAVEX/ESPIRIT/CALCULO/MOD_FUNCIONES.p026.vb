' Lo que FINIQUITOS (026, NC600010 "TIPOS DE FINIQUITOS") pide a MOD_FUNCIONES:
' el catálogo de tipos de finiquito (dbENC199) por el procedimiento sp_MOD_FUNCIONES_GetTipoFiniquitos_.
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Module MOD_FUNCIONES

    ''' <summary>
    ''' Tipos de finiquito cuya clave empieza con Filtro ("" = todos): NUM_DOC, CLAVE_FINIQUITO, descripcion,
    ''' dias_fijos, meses_fijos, importe_fijo, prima_antiguedad, dias_var, meses_var, importe_var.
    ''' Nothing si falla.
    ''' </summary>
    Public Function GetTipoFiniquitos(ByVal Filtro As String) As DataTable
        Dim sqlConn As SqlConnection
        Dim SQLcmd As SqlCommand
        Dim SQLda As SqlDataAdapter
        Dim DATtab As New DataTable

        Try
            sqlConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sqlConn.Open()

            SQLcmd = New SqlCommand()
            SQLcmd.Connection = sqlConn
            SQLcmd.CommandTimeout = 30000
            SQLcmd.CommandType = CommandType.StoredProcedure
            SQLcmd.CommandText = "sp_MOD_FUNCIONES_GetTipoFiniquitos_"
            SQLcmd.Parameters.AddWithValue("@FILTRO", Filtro.Trim)

            SQLda = New SqlDataAdapter(SQLcmd)
            SQLda.Fill(DATtab)

            Return DATtab

        Catch ex As Exception
            MessageBox.Show("MOD_FUNCIONES.GetTipoFiniquitos : " & ex.Message)
            Return Nothing

        Finally
            sqlConn?.Close()
            SQLcmd?.Dispose()
            SQLda?.Dispose()
            sqlConn?.Dispose()

        End Try
    End Function

End Module
End Namespace
