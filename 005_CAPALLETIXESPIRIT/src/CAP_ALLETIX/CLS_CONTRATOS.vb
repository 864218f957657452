' Holds one worker contract and wraps the stored procedures that add, delete, list and re-status
' contracts and query their expirations. Insert and Delete send values set earlier through the
' properties. The Shared members take all their input as arguments and keep no state. Each method
' builds its own connection from MOD_GLOBAL.gCONFIG.CONN_STRING_SIST, runs one stored procedure
' and releases everything in Finally, so calls can come in any order. Errors are caught, shown in
' a message box and not rethrown, so the DataTable functions return Nothing on failure.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Namespace CAP_ALLETIX
Public Class CLS_CONTRATOS
    Private _ID As Integer
    Private _CLAVE_TRABAJADOR As Object
    Private _CLAVE_CONTRATO As String
    Private _TIPO_DOCUMENTO As String
    ''' <summary>
    ''' An unset Date is 01/01/0001, which is before the earliest value of the SQL Server datetime
    ''' type, so FechaInicial and FechaFinal must be set before Insert or the parameter conversion
    ''' fails.
    ''' </summary>
    Private _fecha_inicio As Date
    Private _fecha_fin As Date
    Private _duracion As Integer

    Public Property Id As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            _ID = value
        End Set
    End Property
    Public Property ClaveTrabajador As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(value As String)
            _CLAVE_TRABAJADOR = value
        End Set
    End Property
    Public Property ClaveContrato As String
        Get
            Return _CLAVE_CONTRATO
        End Get
        Set(value As String)
            _CLAVE_CONTRATO = value
        End Set
    End Property
    Public Property TipoDocumento As String
        Get
            Return _TIPO_DOCUMENTO
        End Get
        Set(value As String)
            _TIPO_DOCUMENTO = value
        End Set
    End Property
    Public Property FechaInicial As Date
        Get
            Return _fecha_inicio
        End Get
        Set(value As Date)
            _fecha_inicio = value
        End Set
    End Property
    Public Property FechaFinal As Date
        Get
            Return _fecha_fin
        End Get
        Set(value As Date)
            _fecha_fin = value
        End Set
    End Property
    Public Property Duracion As Integer
        Get
            Return _duracion
        End Get
        Set(value As Integer)
            _duracion = value
        End Set
    End Property


    ''' <summary>
    ''' Adds one contract from the six fields other than _ID, so Id is neither sent nor filled in
    ''' with a new key afterwards.
    ''' </summary>
    Public Sub Insert()
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_AddContrato_"
            ' Parameters.Add(name, value) infers each parameter's SQL type from the .NET type of
            ' the value, e.g. Date to datetime and Integer to int.
            loComandoSQL.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            loComandoSQL.Parameters.Add("@CLAVE_CONTRATO", _CLAVE_CONTRATO)
            loComandoSQL.Parameters.Add("@CLAVE_TIPO", _TIPO_DOCUMENTO)
            loComandoSQL.Parameters.Add("@fecha_inicial", _fecha_inicio)
            loComandoSQL.Parameters.Add("@fecha_final", _fecha_fin)
            loComandoSQL.Parameters.Add("@duracion", _duracion)
            ' The row count from ExecuteNonQuery is ignored, so nothing confirms that a row was
            ' written.
            Dim res As Integer = loComandoSQL.ExecuteNonQuery()
        Catch ex As Exception
            ' The exception is swallowed after the message, so a caller of Insert continues as if
            ' it had succeeded.
            MessageBox.Show("CLS_CONTRATOS.Insert : " & ex.Message)
        Finally
            ' These Nothing checks matter because the constructor or Open can throw before the
            ' command exists, and a bad connection string throws before oConec is assigned at all.
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Bulk-creates contracts for one contract key and document type. No worker key is passed, so
    ''' the set of workers affected is chosen inside sp_CON_InsertContratosMasivos_.
    ''' </summary>
    Public Shared Sub InsertContratosMasivos(ClaveContrato As String, TipoDocumento As String)
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            ' Raised from the SqlCommand default of 30 seconds to 500 seconds, since this one call
            ' may touch many rows.
            loComandoSQL.CommandTimeout = 500
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_InsertContratosMasivos_"
            loComandoSQL.Parameters.Add("@CLAVE_CONTRATO", ClaveContrato)
            loComandoSQL.Parameters.Add("@CLAVE_TIPO", TipoDocumento)
            Dim res As Integer = loComandoSQL.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("InsertContratosMasivos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Deletes by the _ID field only, so Id must be set first; an unset Id sends 0.
    ''' </summary>
    Public Sub Delete()
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_DeleteContrato_"
            loComandoSQL.Parameters.Add("@ID_CONTRATO", _ID)
            Dim res As Integer = loComandoSQL.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.Delete : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Both dates go to the procedure unchanged, with no check here that FechaInicial is on or
    ''' before FechaFinal.
    ''' </summary>
    Public Shared Sub DeleteMasivos(FechaInicial As Date, FechaFinal As Date)
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_DeleteContratosMasivos_"
            loComandoSQL.Parameters.Add("@fecha_inicial", FechaInicial)
            loComandoSQL.Parameters.Add("@fecha_final", FechaFinal)
            Dim res As Integer = loComandoSQL.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.DeleteMasivos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Sub
    Public Function GetContrato(Id As Integer) As CLS_CONTRATOS
        Try
        Catch ex As Exception
            MessageBox.Show("GetContrato : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns every row of sp_GRL_CatalogoContratos_ as a new DataTable, or Nothing when the query
    ''' fails.
    ''' </summary>
    Public Shared Function GetCatalogoDeContratos() As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_GRL_CatalogoContratos_"
            ' Because the connection is already open, Fill leaves it open and the Finally block
            ' closes it.
            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            ' The Finally block still runs after this Return, closing the connection and disposing
            ' the command and adapter.
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeContratos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    Public Shared Function GetContratosByTrabajador(ClaveTrabajador As String) As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_GetContratosByTrabajador_"
            loComandoSQL.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            loComandoSQL.Parameters.Add("@detalle", False)
            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoContratosByTrabajador : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    Public Shared Function GetContratosByTrabajadorAll(ClaveTrabajador As String) As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_GetContratosByTrabajador_"
            loComandoSQL.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            loComandoSQL.Parameters.Add("@detalle", True)
            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoContratosByTrabajador : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    Public Shared Function GetVencimientosContratos(FechaInicial As Date, FechaFinal As Date,Duracion As Integer) As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            ' The 500-second timeout here and in GetHistoricoVencimientos allows for queries over
            ' wide date ranges.
            loComandoSQL.CommandTimeout = 500
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_GetVencimientosContratos_"
            loComandoSQL.Parameters.Add("@fecha_inicial", FechaInicial)
            loComandoSQL.Parameters.Add("@fecha_final", FechaFinal)
            loComandoSQL.Parameters.Add("@duracion_default", Duracion)

            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetVencimientosContratos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Takes only the date range, with no duration value, and returns the procedure's rows or
    ''' Nothing on error.
    ''' </summary>
    Public Shared Function GetHistoricoVencimientos(FechaInicial As Date, FechaFinal As Date) As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandTimeout = 500
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_GetHistoricoVencimientos_"
            loComandoSQL.Parameters.Add("@fecha_inicial", FechaInicial)
            loComandoSQL.Parameters.Add("@fecha_final", FechaFinal)

            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("GetHistoricoVencimientos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try

    End Function
    Public Shared Function ActualizaEstatusContratos(ClaveTrabajador As String,id_anterior As Integer,id_actual As Integer) As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_ActualizaEstatusContrato_"
            loComandoSQL.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            loComandoSQL.Parameters.Add("@ID_ANT", id_anterior)
            loComandoSQL.Parameters.Add("@ID_ACT", id_actual)
            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ActualizaEstatusContratos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Takes only the worker key, so any contract whose status is changed is found by the procedure
    ''' from that key alone.
    ''' </summary>
    Public Shared Function ActualizaEstatusAfterDelete(ClaveTrabajador As String) As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_ActualizaEstatusAfterDelete_"
            loComandoSQL.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            ' This label is shared with ActualizaEstatusContratos, so the message alone does not
            ' show which of the two failed.
            MessageBox.Show("ActualizaEstatusContratos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Updates one expiration row chosen by IDVencimiento. FechaFinal is sent as given and is not
    ''' worked out from Duracion here, so the caller must keep the two consistent.
    ''' </summary>
    Public Shared Function ActualizaDuracionVencimientos(IDVencimiento As Integer, Duracion As Integer, FechaFinal As Date) As DataTable
        Dim dt As New DataTable
        Dim loComandoSQL As SqlCommand
        Dim oConec As SqlConnection
        Dim da As SqlDataAdapter
        Try
            oConec = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            oConec.Open()
            loComandoSQL = New SqlCommand
            loComandoSQL.Connection = oConec
            loComandoSQL.CommandType = CommandType.StoredProcedure
            loComandoSQL.CommandText = "sp_CON_UpdateDuracionVencimientos_"
            loComandoSQL.Parameters.Add("@ID_VENCIMIENTO", IDVencimiento)
            loComandoSQL.Parameters.Add("@duracion", Duracion)
            loComandoSQL.Parameters.Add("@fecha_final", FechaFinal)
            da = New SqlDataAdapter(loComandoSQL)
            da.Fill(dt)
            Return dt
        Catch ex As Exception
            MessageBox.Show("ActualizaDuracionVencimientos : " & ex.Message)
        Finally
            If oConec IsNot Nothing Then oConec.Close()
            If loComandoSQL IsNot Nothing Then loComandoSQL.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If oConec IsNot Nothing Then oConec.Dispose()
        End Try
    End Function

End Class
End Namespace
