' Wraps stored procedures that read, delete, update and look up capture records keyed by company,
' period and a maestro code, each as a shared function returning a DataTable. Every function
' follows one pattern: open a new connection from gCONFIG.CONN_STRING_SIST, run a named stored
' procedure with parameters added by name, fill a DataTable through a SqlDataAdapter and return
' it. No state is shared between calls and no call order is required, because each function opens
' and closes its own connection. On any exception the message is shown in a MessageBox prefixed by
' the function name, and the function returns Nothing to its caller.
Option Strict Off
Option Explicit On

Imports System.Net.Mail
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CONSULTAS.CLS_EXTERNAS
Imports System.Math

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL


    ''' <summary>
    ''' Key strings are trimmed before being sent, so " 01 " and "01" query the same rows. A Nothing
    ''' argument makes Trim throw, which lands in the Catch and yields Nothing.
    ''' </summary>
    Public Shared Function GetCapturasMaestros(ByVal CveEmpresa As String, ByVal CvePeriodo As String, ByVal CveMaestro As String) As DataTable
        Dim dt As DataTable = New DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            With cm
                .Connection = cn
                ' CommandTimeout is in seconds, so 30000 lets the procedure run for about eight
                ' hours and twenty minutes before ADO.NET cancels it.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_GetCapturasMaestros_"
                ' Add(name, value) infers the SQL type from the .NET value. Parameters are bound
                ' by name, so the order of the Add calls need not match the procedure's
                ' declaration.
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())
                .Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim())
                .Parameters.Add("@CLAVE_MAESTRO", CveMaestro.Trim())
            End With
            da = New SqlClient.SqlDataAdapter(cm)
            ' The connection is already open, so Fill leaves it open after reading. The Finally
            ' block is what closes it.
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            ' After the message the function ends without a Return, so callers receive Nothing and
            ' must check for it before reading rows.
            MessageBox.Show("GetCapturasMaestros : " + ex.Message)
        Finally
            ' The Finally block runs after the Return value is taken as well as after the Catch.
            ' It closes the connection before disposing the objects, and every function in this
            ' file repeats this cleanup sequence.
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The delete goes through Fill, so any result set the procedure sends back becomes the
    ''' returned table. If the procedure returns none, the table has no columns or rows.
    ''' </summary>
    Public Shared Function BorrarCapturasMaestros(ByVal IdReg As Integer) As DataTable
        Dim dt As DataTable = New DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_BorrarCapturasMaestros_"
                .Parameters.Add("@IDREG", IdReg)
            End With
            da = New SqlClient.SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("BorrarCapturasMaestros : " + ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' This function takes maestro before periodo, unlike GetCapturasMaestros. Callers passing
    ''' arguments by position must follow this order, while the procedure still receives each value
    ''' under its own parameter name.
    ''' </summary>
    Public Shared Function GetClasesCapturasMaestros(ByVal CveEmpresa As String,
                                        ByVal CveMaestro As String,
                                        ByVal CvePeriodo As String,
                                        ByVal Operacion As String) As DataTable
        Dim dt As DataTable = New DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_GetClasesCapturasMaestros_"
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())
                .Parameters.Add("@CLAVE_MAESTRO", CveMaestro.Trim())
                .Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim())
                .Parameters.Add("@OPERACION", Operacion.Trim())
            End With
            da = New SqlClient.SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetClasesCapturasMaestros : " + ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Hours, cost and total go through as Double. Total is passed as given and not computed here
    ''' from NumHrs and Costo, so for 4 hours at 150 the caller must supply 600 itself.
    ''' </summary>
    Public Shared Function ActualizaCapturasMaestros(ByVal CveEmpresa As String,
                                                    ByVal CveMaestro As String,
                                                    ByVal CvePeriodo As String,
                                                    ByVal CveClase As String,
                                                    ByVal NumHrs As Double,
                                                    ByVal Costo As Double,
                                                    ByVal Total As Double) As DataTable
        Dim dt As DataTable = New DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_ActualizaCapturasMaestros_"
                .Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim())
                .Parameters.Add("@CLAVE_MAESTRO", CveMaestro.Trim())
                .Parameters.Add("@CLAVE_PERIODO", CvePeriodo.Trim())
                .Parameters.Add("@CLAVE_CLASE", CveClase.Trim())
                .Parameters.Add("@NUM_HORAS", NumHrs)
                .Parameters.Add("@COSTO", Costo)
                .Parameters.Add("@TOTAL", Total)
            End With
            da = New SqlClient.SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ActualizaCapturasMaestros : " + ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    Public Shared Function GetMovimientosMaestrosID(ByVal IdReg As Integer) As DataTable
        Dim dt As DataTable = New DataTable
        Dim cn As SqlClient.SqlConnection
        Dim cm As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter

        Try
            cn = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cm = New SqlClient.SqlCommand
            With cm
                .Connection = cn
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CPT_GetMovimientosMaestrosID_"
                .Parameters.Add("@IDREG", IdReg)
            End With
            da = New SqlClient.SqlDataAdapter(cm)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetMovimientosMaestrosID : " + ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cm IsNot Nothing Then cm.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function


End Class
End Namespace
