Imports System.Data.SqlClient

Namespace ESPIRIT
' Catálogos que REPNOM (067) pide a esta clase por su nombre completo (LORVAVEX.ESPIRIT.CLS_CATALOGOS).
Partial Public Class CLS_CATALOGOS

    ''' <summary>
    ''' Acumulados por trabajador del ejercicio (NR970010): filtros de la pantalla, nóminas y operación (0 nómina,
    ''' 1 finiquitos, 2 ambos); Nothing si falla.
    ''' </summary>
    Public Shared Function GetTrabajadoresAcumByTrabajador(ByVal CveEmpresa As String, ByVal Ejercicio As Integer, ByVal Filtro As String, ByVal Filtro2 As String, ByVal Filtro3 As String, ByVal Nominas As String, ByVal Operacion As Integer) As DataTable
        Dim Tabla As New DataTable
        Try
            Using cn As New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST), cms As New SqlCommand("sp_GetTrabajadoresAcumByTrabajador_", cn)
                cms.CommandType = CommandType.StoredProcedure
                cms.CommandTimeout = 30000
                cms.Parameters.AddWithValue("@CveEmpresa", CveEmpresa)
                cms.Parameters.AddWithValue("@Ejercicio", Ejercicio)
                cms.Parameters.AddWithValue("@Filtro", Filtro)
                cms.Parameters.AddWithValue("@Filtro2", Filtro2)
                cms.Parameters.AddWithValue("@Filtro3", Filtro3)
                cms.Parameters.AddWithValue("@Nominas", Nominas)
                cms.Parameters.AddWithValue("@Operacion", Operacion)
                Using dta As New SqlDataAdapter(cms)
                    dta.Fill(Tabla)
                End Using
            End Using
            Return Tabla
        Catch ex As Exception
            MessageBox.Show("CLS_CATALOGOS.GetTrabajadoresAcumByTrabajador : " & ex.Message)
            Return Nothing
        End Try
    End Function

End Class
End Namespace
