' Calls the sp_CAL_DesacumulaFiniquitos_ stored procedure for one worker key and returns its rows
' as a DataTable. The shared function opens its own connection from the global system connection
' string, passes the three flag strings, the key and the application date as parameters, then
' releases its objects in Finally.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_CALCULO

#Region "ModFiniquitos"

    Public Shared Function DesacumulaTotalesFiniquitos(ByVal Tipo_Desacumule As String, ByVal Des_Mensual As String, ByVal Des_Bimestral As String, ByVal Des_Anual As String, ByVal Periodo As String, ByVal Clave As String, ByVal FechaAplicacion As DateTime) As DataTable
        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        Dim da As SqlDataAdapter
        Dim ds As DataTable
        Dim dc As DataColumn

        ds = New DataTable
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            ' The timeout is in seconds, so 30000 allows about 8.3 hours.
            cmd.CommandTimeout = 30000

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAL_DesacumulaFiniquitos_"
            ' This Add overload infers each SQL type from the value, so strings go as text and the
            ' date as a datetime.
            cmd.Parameters.Add("@p_Des_Mensual", Des_Mensual)
            cmd.Parameters.Add("@p_Des_Bimestral", Des_Bimestral)
            cmd.Parameters.Add("@p_Des_Anual", Des_Anual)
            cmd.Parameters.Add("@p_Clave_Trabajador", Clave)
            cmd.Parameters.Add("@p_FechaAplicacion", FechaAplicacion)
            da = New SqlDataAdapter(cmd)
            da.Fill(ds)

            System.Windows.Forms.Cursor.Current = Cursors.Default

            ' Assigning the function name sets the result. If any earlier step throws, the
            ' function returns Nothing.
            DesacumulaTotalesFiniquitos = ds


        Catch ex As Exception
            ' Errors are shown to the user, not rethrown, so callers must check for Nothing.
            MessageBox.Show("DesacumulaTotalesNominaIndiv : " + ex.Message)
        Finally
            ' The null checks matter when the constructor or Open fails before later objects
            ' exist.
            If cn IsNot Nothing Then cn.Close()

            If cmd IsNot Nothing Then cmd.Dispose()
            ds.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

#End Region


End Class
End Namespace
