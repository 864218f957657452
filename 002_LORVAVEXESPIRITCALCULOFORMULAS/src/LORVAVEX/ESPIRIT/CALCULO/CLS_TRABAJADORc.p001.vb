' Miembro de CLS_TRABAJADORc que llaman las formas de CALCULO.exe (001: NC510011, NC520011, NC560012):
' lista de trabajadores cuyos ausentismos del periodo pasan del tope (aviso de ausentismos).
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public NotInheritable Class CLS_TRABAJADORc

    Public Shared Function ExecutaAvisoAusentismos(ByVal CveEmpresa As String, ByVal CvePer As String, ByVal Tope As Integer) As DataTable
        Dim dt As New DataTable
        Try
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlCommand("sp_ExecutaAvisoAusentismos_", cn)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = 30000
                cmd.Parameters.Add("@CVEEMP", CveEmpresa.Trim)
                cmd.Parameters.Add("@CVEPERIODO", CvePer.Trim)
                cmd.Parameters.Add("@TOPE", Tope)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        Catch ex As Exception
            MessageBox.Show("ExecutaAvisoAusentismos  : " & ex.Message)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
