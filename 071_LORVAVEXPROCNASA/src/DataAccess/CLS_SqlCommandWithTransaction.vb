' Clase de LORVAVEX.PROCNASA (DataAccess) que usan ReciboNET (016, 018) y Facturak (072).
Imports System.Data.SqlClient

Namespace Global.LORVAVEX.PROCNASA.DataAccess
    ''' <summary>
    ''' Una conexión abierta con una transacción: las sentencias que se ejecutan con ella quedan pendientes hasta
    ''' CommitTransaction, y RollBackTransaction las deshace. Dispose cierra la conexión (lo no confirmado se deshace).
    ''' </summary>
    Public Class CLS_SqlCommandWithTransaction
        Implements IDisposable

        Private m_Connection As SqlConnection
        Private m_Transaction As SqlTransaction

        Public ReadOnly Property Transaction As SqlTransaction
            Get
                Return m_Transaction
            End Get
        End Property

        Public Sub New(ByVal ConnectionString As String)
            m_Connection = New SqlConnection(ConnectionString)
            m_Connection.Open()
            m_Transaction = m_Connection.BeginTransaction()
        End Sub

        Public Function ExecuteNonQuery(ByVal Sql As String) As Integer
            Using Command As New SqlCommand(Sql, m_Connection, m_Transaction)
                Command.CommandTimeout = 0
                Return Command.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>Un comando en la conexión y la transacción (para sentencias con parámetros).</summary>
        Public Function CreateCommand(ByVal Sql As String) As SqlCommand
            Return New SqlCommand(Sql, m_Connection, m_Transaction) With {.CommandTimeout = 0}
        End Function

        Public Sub CommitTransaction()
            If m_Transaction IsNot Nothing Then
                m_Transaction.Commit()
                m_Transaction = Nothing
            End If
        End Sub

        Public Sub RollBackTransaction()
            If m_Transaction IsNot Nothing Then
                m_Transaction.Rollback()
                m_Transaction = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Transaction IsNot Nothing Then
                m_Transaction.Dispose()
                m_Transaction = Nothing
            End If
            If m_Connection IsNot Nothing Then
                m_Connection.Dispose()
                m_Connection = Nothing
            End If
        End Sub

    End Class
End Namespace

Namespace Global.LORVAVEX.PROCNASA.DataAccess
    ''' <summary>
    ''' La conexión y la transacción de una verificación de tablas (CLS_ReciboNet.ExecuteAssemblyBookStructure): se abren
    ''' al empezar, SqlHelper.CHKConnections las tiene mientras dura, y al final se confirman o se deshacen. Las sentencias
    ''' de MINETRA y de SqlHelper van en sus propias conexiones.
    ''' </summary>
    Public Class CLS_CHKConnections
        Public Property SystemConnection As SqlConnection
        Public Property SystemTransaction As SqlTransaction

        Public Sub StartConnectionsAndTransactions()
            SystemConnection = New SqlConnection([GLOBAL].CONFIG.SystemConnectionString)
            SystemConnection.Open()
            SystemTransaction = SystemConnection.BeginTransaction()
        End Sub

        Public Sub CloseWithCommit()
            Cierra(True)
        End Sub

        Public Sub CloseWithRollBack()
            Cierra(False)
        End Sub

        Private Sub Cierra(ByVal Confirma As Boolean)
            If SystemTransaction IsNot Nothing Then
                If Confirma Then SystemTransaction.Commit() Else SystemTransaction.Rollback()
                SystemTransaction = Nothing
            End If
            If SystemConnection IsNot Nothing Then SystemConnection.Dispose()
            SystemConnection = Nothing
            SqlHelper.CHKConnections = Nothing
        End Sub
    End Class
End Namespace
