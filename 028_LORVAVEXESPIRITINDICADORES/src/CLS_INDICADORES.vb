' Loads human-resources indicator rows for one company from a stored procedure, filtered by
' branch, worker type, grouping, payroll, active flag and a date range. The shared method opens
' its own connection from the global config string, fills a DataTable through an adapter and
' returns it. On any error it shows a message box and returns Nothing.
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Types
Imports System.Windows.Forms

Public Class CLS_INDICADORES

    Dim da As DataHelper


    Public Shared Function Get_INDI_DatosRecursosHumanos_(ByVal CveEmp As String, ByVal FiltroSuc As String, ByVal FiltroTT As String, ByVal FiltroAgrupa As String, ByVal FiltroNom As String, ByVal FiltroActivo As String, ByVal FechaI As Date, ByVal FechaF As Date) As DataTable

        Dim dtTemp As New DataTable
        Dim dtReplica As DataTable
        Dim oConn As SqlConnection
        Dim ocmd As SqlCommand
        Dim oadpt As SqlDataAdapter

        Try

            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()
            ocmd = New SqlCommand

            With ocmd
                .Connection = oConn
                ' The timeout is in seconds, so the procedure may run for up to 30000 seconds,
                ' over eight hours.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_INDI_GetDatosRecursosHumanos_"

                ' A Nothing filter makes Trim throw, which lands in the Catch and shows the
                ' message box.
                .Parameters.Add("@CVEEMPRESA", CveEmp.Trim())
                .Parameters.Add("@FILTROSUCURSAL", FiltroSuc.Trim())
                .Parameters.Add("@FILTROTIPOTRAB", FiltroTT.Trim())
                .Parameters.Add("@FILTROAGRUPA", FiltroAgrupa.Trim())
                .Parameters.Add("@FILTRONOMINA", FiltroNom.Trim())
                .Parameters.Add("@FILTROACTIVO", FiltroActivo.Trim())
                .Parameters.Add("@FECHA_I", FechaI)
                .Parameters.Add("@FECHA_F", FechaF)

                oadpt = New SqlDataAdapter(ocmd)
                oadpt.Fill(dtTemp)

                ' This is the same table object as dtTemp, not a copy.
                dtReplica = dtTemp
            End With

            Return dtReplica

        Catch ex As Exception
            MessageBox.Show("CLS_INDICADORES.Get_INDI_DatosRecursosHumanos_ : " & ex.Message)
        Finally
            ' The Finally runs after the Return too, so the connection is closed on both the
            ' success path and the error path.
            If oConn IsNot Nothing Then oConn.Close()
            If ocmd IsNot Nothing Then ocmd.Dispose()
            dtTemp.Dispose()
            If oadpt IsNot Nothing Then oadpt.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function

End Class
