' Builds SQL Server connections and data adapters from an XML settings file whose path is given at
' construction. SetConnection reads the first row of a CONFIG table from that file and assembles a
' connection string from it. It tests that string by opening and closing a connection, which it
' then exposes through Connection. The SetDataAdapter overloads create an adapter for a query, on
' a caller's connection or on a new one built from the same file, and attach builder-generated
' update, insert and delete commands. Errors are caught rather than thrown and are reported
' through CapaDeDatosOK and Mensaje.
Imports System.Data.SqlClient
Imports System.IO

Public Class CLS_CapaDeDatos
    ''' <summary>
    ''' Outcome of the last SetConnection or SetDataAdapter call; it is False until one of them
    ''' succeeds.
    ''' </summary>
    Private CapaDeDatosOK_ As Boolean
    ''' <summary>
    ''' Written only on failure, so after a later success it still holds the previous message.
    ''' </summary>
    Private Mensaje_ As String
    Private ConfigPath_ As String
    Private Conn As SqlClient.SqlConnection
    Private DataAdapter_ As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Kept together with the adapter it generated commands for; each SetDataAdapter call replaces
    ''' both.
    ''' </summary>
    Private Sqlcommand As SqlClient.SqlCommandBuilder
    Private Command_ As New SqlClient.SqlCommand

    Public ReadOnly Property Connection() As SqlClient.SqlConnection
        Get
            Return Conn
        End Get
    End Property

    Public ReadOnly Property DataAdapter() As SqlClient.SqlDataAdapter
        Get
            Return DataAdapter_
        End Get
    End Property

    Public ReadOnly Property CapaDeDatosOK() As Boolean
        Get
            Return CapaDeDatosOK_
        End Get
    End Property

    Public ReadOnly Property Mensaje() As String
        Get
            Return Mensaje_
        End Get
    End Property
    Public ReadOnly Property Command() As SqlClient.SqlCommand
        Get
            Return Command_
        End Get
    End Property


    ''' <summary>
    ''' Only stores the path; the file is not read or checked until SetConnection or
    ''' SetDataAdapter(Query) runs.
    ''' </summary>
    Public Sub New(ByVal ConfigPath As String)
        ConfigPath_ = ConfigPath
    End Sub

    Public Sub SetConnection()
        Dim Cadena_Conexion As String
        Try

            ' Cleared up front so a repeated call cannot keep a stale success from an earlier run.
            CapaDeDatosOK_ = False
            Dim myArchivoConfig As New FileInfo(ConfigPath_)

            If myArchivoConfig.Exists = True Then
                Dim dsConfiguracion As New DataSet("ds")
                ' ReadXml makes one row per repeated element in a table named after it. Only row 0
                ' of CONFIG is used, so a file without that table or row ends in the Catch with
                ' the exception text in Mensaje.
                dsConfiguracion.ReadXml(ConfigPath_)

                ' Generar la cadena de conexion y conectar a la BASE DE DATOS
                Cadena_Conexion = "server=" & dsConfiguracion.Tables("CONFIG").Rows(0).Item("SERVIDOR") & ";" _
                & "uid=" & dsConfiguracion.Tables("CONFIG").Rows(0).Item("USUARIO") & ";" _
                & "pwd=" & PROCNASA.Funciones.Decodifica_(dsConfiguracion.Tables("CONFIG").Rows(0).Item("PASSWORD")) & ";" _
                & "database=" & dsConfiguracion.Tables("CONFIG").Rows(0).Item("BASEDATOS")

                ' The open and close only prove the settings work; the connection handed out
                ' through Connection is left closed, and an adapter or caller must open it.
                Conn = New SqlClient.SqlConnection(Cadena_Conexion)
                Conn.Open()
                Conn.Close()

                CapaDeDatosOK_ = True
            Else
                CapaDeDatosOK_ = False
                Mensaje_ = "No existe el archivo de configuración"
            End If
        Catch ex As Exception
            CapaDeDatosOK_ = False
            Mensaje_ = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The builder derives update, insert and delete commands from the query's select schema;
    ''' GetUpdateCommand throws when the result has no primary or unique key column, and that
    ''' failure is reported through Mensaje.
    ''' </summary>
    Public Sub SetDataAdapter(ByVal Query As String, ByVal Sql_Connection As SqlConnection)
        Try
            DataAdapter_ = New SqlClient.SqlDataAdapter(Query, Sql_Connection)
            Sqlcommand = New SqlClient.SqlCommandBuilder(DataAdapter_)
            DataAdapter_.UpdateCommand = Sqlcommand.GetUpdateCommand
            DataAdapter_.InsertCommand = Sqlcommand.GetInsertCommand
            DataAdapter_.DeleteCommand = Sqlcommand.GetDeleteCommand
            CapaDeDatosOK_ = True

        Catch ex As Exception
            CapaDeDatosOK_ = False
            Mensaje_ = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Repeats SetConnection's parsing of the settings file without a test open, so a bad server or
    ''' password surfaces when the builder fetches the schema below and lands in Mensaje.
    ''' </summary>
    Public Sub SetDataAdapter(ByVal Query As String)
        Dim Cadena_Conexion As String
        Dim Conn_ As SqlClient.SqlConnection
        Try
            CapaDeDatosOK_ = False

            ' Leer el archivo que contiene los datos para conectarse a la BASE DE DATOS
            Dim myArchivoConfig As New FileInfo(ConfigPath_)

            If myArchivoConfig.Exists = True Then
                Dim dsConfiguracion As New DataSet("ds")
                dsConfiguracion.ReadXml(ConfigPath_)

                ' Generar la cadena de conexion y conectar a la BASE DE DATOS
                Cadena_Conexion = "server=" & dsConfiguracion.Tables("CONFIG").Rows(0).Item("SERVIDOR") & ";" _
                & "uid=" & dsConfiguracion.Tables("CONFIG").Rows(0).Item("USUARIO") & ";" _
                & "pwd=" & PROCNASA.Funciones.Decodifica_(dsConfiguracion.Tables("CONFIG").Rows(0).Item("PASSWORD")) & ";" _
                & "database=" & dsConfiguracion.Tables("CONFIG").Rows(0).Item("BASEDATOS")

                ' Reachable only through the adapter's commands; Connection still returns whatever
                ' SetConnection last created.
                Conn_ = New SqlClient.SqlConnection(Cadena_Conexion)
                DataAdapter_ = New SqlClient.SqlDataAdapter(Query, Conn_)
                Sqlcommand = New SqlClient.SqlCommandBuilder(DataAdapter_)
                DataAdapter_.UpdateCommand = Sqlcommand.GetUpdateCommand
                DataAdapter_.InsertCommand = Sqlcommand.GetInsertCommand
                DataAdapter_.DeleteCommand = Sqlcommand.GetDeleteCommand
                CapaDeDatosOK_ = True
            Else
                CapaDeDatosOK_ = False
                Mensaje_ = "No existe el archivo de configuración"
            End If
        Catch ex As Exception
            CapaDeDatosOK_ = False
            Mensaje_ = ex.Message
        End Try
    End Sub

End Class
