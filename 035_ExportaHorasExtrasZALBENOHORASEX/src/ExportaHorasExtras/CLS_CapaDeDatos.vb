' Reads SQL Server connection settings from an XML configuration file and prepares SqlConnection
' and SqlDataAdapter objects for the rest of the program. The constructor only stores the file
' path, and the file is read each time SetConnection or the one-argument SetDataAdapter runs.
' Every setup method reports its outcome through CapaDeDatosOK and, on failure, a text in Mensaje
' instead of throwing, so callers should check CapaDeDatosOK after each call. Adapters get insert,
' update and delete commands generated from their select query, so a filled DataSet can be written
' back.
Imports ExportaHorasExtras.ZALBENO.HORAS_EXTRAS
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data

Namespace Global.ExportaHorasExtras
    Public Class CLS_CapaDeDatos

        ''' <summary>
        ''' Shared result flag that every setup method overwrites, so it reflects only the most
        ''' recent call.
        ''' </summary>
        Private CapaDeDatosOK_ As Boolean
        ''' <summary>
        ''' Written only on failure; a later success leaves the old text in place, so read it only
        ''' while CapaDeDatosOK is False.
        ''' </summary>
        Private Mensaje_ As String
        Private ConfigPath_ As String
        Public ReadOnly Property Connection() As SqlConnection
            Get
                Return Conn
            End Get
        End Property
        Private Conn As SqlConnection
        Private DataAdapter_ As SqlDataAdapter
        Public ReadOnly Property DataAdapter() As SqlDataAdapter
            Get
                Return DataAdapter_
            End Get
        End Property
        Private Sqlcommand As SqlCommandBuilder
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
        Private Command_ As SqlCommand = New SqlCommand()
        Public ReadOnly Property Command() As SqlCommand
            Get
                Return Command_
            End Get
        End Property

        Public Sub New(ByVal ConfigPath As String)
            ConfigPath_ = ConfigPath
        End Sub

        ''' <summary>
        ''' Builds Conn from the first row of the CONFIG table in the file, then opens and closes it
        ''' at once as a reachability test, so Conn is handed out closed and callers must open it
        ''' themselves.
        ''' </summary>
        Public Sub SetConnection()
            Try
                CapaDeDatosOK_ = False

                Dim FileInfo As System.IO.FileInfo

                FileInfo = New System.IO.FileInfo(ConfigPath_)

                If FileInfo.Exists Then
                    Dim Data_ As DataSet = New DataSet("ds")

                    ' If the XML has no CONFIG table, no row, or lacks one of the SERVIDOR,
                    ' USUARIO, PASSWORD or BASEDATOS columns, the lookups below throw and end in
                    ' the Catch block.
                    Data_.ReadXml(ConfigPath_)

                    ' The stored PASSWORD value is passed through Decodifica_ before it is placed
                    ' in the pwd part of the string.
                    Conn = New SqlConnection("server=" & _
                                                     Data_.Tables("CONFIG").Rows(0).Item("SERVIDOR") & ";uid=" & _
                                                     Data_.Tables("CONFIG").Rows(0).Item("USUARIO") & ";pwd=" & _
                                                     LORVAVEX.PROCNASA.Funciones.Decodifica_(CStr(Data_.Tables("CONFIG").Rows(0).Item("PASSWORD"))) & ";database=" & _
                                                     Data_.Tables("CONFIG").Rows(0).Item("BASEDATOS"))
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
        ''' Uses the connection supplied by the caller; SqlCommandBuilder derives the write commands
        ''' from the select query, and GetUpdateCommand throws when the query returns no key column,
        ''' which leaves CapaDeDatosOK False.
        ''' </summary>
        Public Sub SetDataAdapter(ByVal Query As String, ByVal Sql_Connection As SqlConnection)
            Try
                DataAdapter_ = New SqlDataAdapter(Query, Sql_Connection)

                Sqlcommand = New SqlCommandBuilder(DataAdapter_)

                DataAdapter_.UpdateCommand = Sqlcommand.GetUpdateCommand()
                DataAdapter_.InsertCommand = Sqlcommand.GetInsertCommand()
                DataAdapter_.DeleteCommand = Sqlcommand.GetDeleteCommand()

                CapaDeDatosOK_ = True
            Catch ex As Exception
                CapaDeDatosOK_ = False
                Mensaje_ = ex.Message
            End Try
        End Sub
        ''' <summary>
        ''' Same as the other overload, except that it reads the configuration file and builds its
        ''' own connection, which is not stored in Conn, so the Connection property does not change.
        ''' </summary>
        Public Sub SetDataAdapter(ByVal Query As String)
            Try
                CapaDeDatosOK_ = False

                Dim FileInfo As System.IO.FileInfo

                FileInfo = New System.IO.FileInfo(ConfigPath_)

                If FileInfo.Exists Then
                    Dim Data_ As DataSet = New DataSet("ds")

                    Data_.ReadXml(ConfigPath_)

                    Dim XConexion_shell As New SqlConnection("server=" & _
                                                                            Data_.Tables("CONFIG").Rows(0).Item("SERVIDOR") & ";uid=" & _
                                                                            Data_.Tables("CONFIG").Rows(0).Item("USUARIO") & ";pwd=" & _
                                                                            LORVAVEX.PROCNASA.Funciones.Decodifica_(CStr(Data_.Tables("CONFIG").Rows(0).Item("PASSWORD"))) & ";database=" & _
                                                                            Data_.Tables("CONFIG").Rows(0).Item("BASEDATOS"))

                    ' The adapter opens this connection during Fill or Update and closes it again
                    ' afterwards, because it starts out closed.
                    DataAdapter_ = New SqlDataAdapter(Query, XConexion_shell)

                    Sqlcommand = New SqlCommandBuilder(DataAdapter_)

                    DataAdapter_.UpdateCommand = Sqlcommand.GetUpdateCommand()
                    DataAdapter_.InsertCommand = Sqlcommand.GetInsertCommand()
                    DataAdapter_.DeleteCommand = Sqlcommand.GetDeleteCommand()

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
End Namespace
