' Keeps a worker's contract records in the database. An instance holds one contract's fields for
' Insert and Delete, and shared methods run the bulk inserts and deletes, the contract and expiry
' queries, and the status and duration updates. Each call opens its own SqlConnection from
' gCONFIG.CONN_STRING_SIST and runs one stored procedure. Its Finally block then closes the
' connection and disposes it with the command and any adapter, so nothing is held open between
' calls. Errors are shown in a MessageBox and not rethrown, so the caller gets no exception, and a
' function that returns a DataTable then returns Nothing.
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.CAP_LORVEZA
''' <summary>
''' One instance stands for one contract row. Id picks the row for Delete, and the other six fields
''' are the values Insert sends, so they must be set through the properties before either call.
''' </summary>
Public Class CLS_CONTRATOS

#Region "VARIABLES PRIVADAS"
    ''' <summary>
    ''' Only Delete sends this value. Insert neither sends it nor reads any key back, so after
    ''' Insert it still holds whatever was set before.
    ''' </summary>
    Private _ID As Integer
    Private _CLAVE_TRABAJADOR
    Private _CLAVE_CONTRATO As String
    Private _TIPO_DOCUMENTO As String

    ''' <summary>
    ''' Dates go out as SqlDbType.DateTime, inferred by Parameters.Add. A Date left unset holds
    ''' Date.MinValue, year 1, which is below the lowest date DateTime accepts (year 1753), so
    ''' Insert with an unset date fails at ExecuteNonQuery and only the MessageBox reports it.
    ''' </summary>
    Private _fecha_inicio As Date
    Private _fecha_fin As Date
    Private _duracion As Integer

#End Region

#Region "PROPIEDADES"

    Public Property Id() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property

    Public Property ClaveTrabajador() As String
        Get
            Return _CLAVE_TRABAJADOR
        End Get
        Set(ByVal Value As String)
            _CLAVE_TRABAJADOR = Value
        End Set
    End Property

    Public Property ClaveContrato() As String
        Get
            Return _CLAVE_CONTRATO
        End Get
        Set(ByVal Value As String)
            _CLAVE_CONTRATO = Value
        End Set
    End Property

    Public Property TipoDocumento() As String
        Get
            Return _TIPO_DOCUMENTO
        End Get
        Set(ByVal Value As String)
            _TIPO_DOCUMENTO = Value
        End Set
    End Property

    Public Property FechaInicial() As Date
        Get
            Return _fecha_inicio
        End Get
        Set(ByVal Value As Date)
            _fecha_inicio = Value
        End Set
    End Property

    Public Property FechaFinal() As Date
        Get
            Return _fecha_fin
        End Get
        Set(ByVal Value As Date)
            _fecha_fin = Value
        End Set
    End Property

    Public Property Duracion() As Integer
        Get
            Return _duracion
        End Get
        Set(ByVal Value As Integer)
            _duracion = Value
        End Set
    End Property

#End Region

#Region "METODOS Y FUNCIONES"
    'FUNCION DE ALTAS
    Public Sub Insert()
        ' Adds one contract from the instance fields through sp_CON_AddContrato_. The caller gets
        ' no value back, and a failure shows only as the MessageBox in Catch.
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection

        Try
            ' A fresh connection per call means instances never share a connection, and two calls
            ' never run in one transaction.
            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_AddContrato_"
            ' Parameters.Add(String, Object) infers the SQL type from the .NET value: a String
            ' goes as NVarChar, a Date as DateTime and an Integer as Int.
            cmdQuery.Parameters.Add("@CLAVE_TRABAJADOR", _CLAVE_TRABAJADOR)
            cmdQuery.Parameters.Add("@CLAVE_CONTRATO", _CLAVE_CONTRATO)
            cmdQuery.Parameters.Add("@CLAVE_TIPO", _TIPO_DOCUMENTO)
            cmdQuery.Parameters.Add("@fecha_inicial", _fecha_inicio)
            cmdQuery.Parameters.Add("@fecha_final", _fecha_fin)
            cmdQuery.Parameters.Add("@duracion", _duracion)


            Dim row As Integer = cmdQuery.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("CLS_CONTRATOS.Insert : " & ex.Message)
        Finally
            ' Finally runs on success and on failure alike. It closes the connection before
            ' disposing the command and then the connection.
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            cnnCONSOFT.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Takes only a contract key and a document type, with no worker key. Which workers the rows
    ''' are created for is therefore decided inside sp_CON_InsertContratosMasivos_.
    ''' </summary>
    Public Shared Sub InsertContratosMasivos(ByVal ClaveContrato As String, _
                                             ByVal TipoDocumento As String)
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection

        Try
            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            ' CommandTimeout is in seconds, so 500 replaces the default of 30. This call and the
            ' two expiry queries set it, and every other call here keeps the default.
            cmdQuery.CommandTimeout = 500
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_InsertContratosMasivos_"
            cmdQuery.Parameters.Add("@CLAVE_CONTRATO", ClaveContrato)
            cmdQuery.Parameters.Add("@CLAVE_TIPO", TipoDocumento)

            Dim row As Integer = cmdQuery.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("InsertContratosMasivos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            cnnCONSOFT.Dispose()
        End Try

    End Sub

    'FUNCION DE BAJAS
    Public Sub Delete()
        ' Removes the contract whose key is in Id and reads no other field, so setting Id alone is
        ' enough. An Id never set goes to the procedure as 0.
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection

        Try
            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_DeleteContrato_"
            cmdQuery.Parameters.Add("@ID_CONTRATO", _ID)

            Dim row As Integer = cmdQuery.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.Delete : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            cnnCONSOFT.Dispose()
        End Try

    End Sub

    Public Shared Sub DeleteMasivos(ByVal FechaInicial As Date,
                                    ByVal FechaFinal As Date)
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection

        Try
            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_DeleteContratosMasivos_"
            cmdQuery.Parameters.Add("@fecha_inicial", FechaInicial)
            cmdQuery.Parameters.Add("@fecha_final", FechaFinal)

            Dim row As Integer = cmdQuery.ExecuteNonQuery

        Catch ex As Exception
            MessageBox.Show("CLS_TRABAJADOR.DeleteMasivos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            cnnCONSOFT.Dispose()
        End Try

    End Sub

    'FUNCION DE CONSULTAS
    Public Function GetContrato(ByVal Id As Integer) As CLS_CONTRATOS

        Dim Contrato As CLS_CONTRATOS

        Try

        Catch ex As Exception
            MessageBox.Show("GetContrato : " & ex.Message)
        End Try

        Return Contrato
    End Function

    ''' <summary>
    ''' Returns the whole contract catalogue from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoDeContratos() As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_GRL_CatalogoContratos_"

            ' Fill runs on an already open connection and leaves it open, so the explicit Close in
            ' Finally is what releases it.
            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            ' A Return inside Try still runs Finally before the caller gets the table.
            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDeContratos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            ' DataTable.Dispose does not clear rows or columns, so the table handed back by the
            ' Return above still holds its data.
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    Public Shared Function GetContratosByTrabajador(ByVal ClaveTrabajador As String) As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_GetContratosByTrabajador_"
            cmdQuery.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            ' The only difference from GetContratosByTrabajadorAll, which sends True to the same
            ' procedure.
            cmdQuery.Parameters.Add("@detalle", False)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("GetCatalogoContratosByTrabajador : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    Public Shared Function GetContratosByTrabajadorAll(ByVal ClaveTrabajador As String) As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_GetContratosByTrabajador_"
            cmdQuery.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmdQuery.Parameters.Add("@detalle", True)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("GetCatalogoContratosByTrabajador : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    Public Shared Function GetVencimientosContratos(ByVal FechaInicial As Date,
                                                    ByVal FechaFinal As Date,
                                                    ByVal Duracion As Integer) As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandTimeout = 500
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_GetVencimientosContratos_"
            cmdQuery.Parameters.Add("@fecha_inicial", FechaInicial)
            cmdQuery.Parameters.Add("@fecha_final", FechaFinal)
            ' The value goes through unchanged, and any meaning given to 0 or a negative number
            ' lies with the procedure.
            cmdQuery.Parameters.Add("@duracion_default", Duracion)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("GetVencimientosContratos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the expiry history for a date range, with the long timeout and no other filter.
    ''' </summary>
    Public Shared Function GetHistoricoVencimientos(ByVal FechaInicial As Date,
                                                    ByVal FechaFinal As Date) As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandTimeout = 500
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_GetHistoricoVencimientos_"
            cmdQuery.Parameters.Add("@fecha_inicial", FechaInicial)
            cmdQuery.Parameters.Add("@fecha_final", FechaFinal)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("GetHistoricoVencimientos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    Public Shared Function ActualizaEstatusContratos(ByVal ClaveTrabajador As String,
                                                     ByVal id_anterior As Integer,
                                                    ByVal id_actual As Integer) As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_ActualizaEstatusContrato_"
            cmdQuery.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            cmdQuery.Parameters.Add("@ID_ANT", id_anterior)
            cmdQuery.Parameters.Add("@ID_ACT", id_actual)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("ActualizaEstatusContratos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs sp_CON_ActualizaEstatusAfterDelete_ for one worker key and returns its result set in
    ''' the same way as ActualizaEstatusContratos.
    ''' </summary>
    Public Shared Function ActualizaEstatusAfterDelete(ByVal ClaveTrabajador As String) As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_ActualizaEstatusAfterDelete_"
            cmdQuery.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("ActualizaEstatusContratos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates one expiry row, chosen by IDVencimiento, with a new duration and end date. Both are
    ''' sent as given, so the caller must keep them consistent, for example a duration of 12 with an
    ''' end date 12 periods after the start.
    ''' </summary>
    Public Shared Function ActualizaDuracionVencimientos(ByVal IDVencimiento As Integer,
                                                     ByVal Duracion As Integer,
                                                    ByVal FechaFinal As Date) As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CON_UpdateDuracionVencimientos_"
            cmdQuery.Parameters.Add("@ID_VENCIMIENTO", IDVencimiento)
            cmdQuery.Parameters.Add("@duracion", Duracion)
            cmdQuery.Parameters.Add("@fecha_final", FechaFinal)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("ActualizaDuracionVencimientos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If cmdQuery IsNot Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If adpDatos IsNot Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

#End Region
End Class
End Namespace
