Imports System.Data.SqlClient

Namespace ESPIRIT.MELRETIX
Partial Public Class CLS_DECLARACION

    ''' <summary>
    ''' Revisa si la declaración 2011 de la empresa trae importes negativos. Regresa un renglón con
    ''' la columna "errores": "N" cuando no hay negativos (ND950010 abre entonces el archivo).
    ''' </summary>
    Public Shared Function ValidaNegativosMelretix2011(ByVal CveEmpresa As String) As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_ValidaNegativosMelretix2011_"
            sql_cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.ValidaNegativosMelretix2011 : " + ex.Message)
        Finally
            sql_cn.Close()
            sql_cm.Dispose()
            da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

End Class
End Namespace
