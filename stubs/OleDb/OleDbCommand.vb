' Stand-in for System.Data.OleDb.OleDbCommand, OleDbParameter, OleDbParameterCollection and
' OleDbType (Jet 4.0 / ACE 12.0), which Mono does not implement. Compiled into the projects
' that use them (OleDb.props); Visual Basic takes these types, declared in source, before
' System.Data's. Only what the suite calls: Connection, CommandText, CommandType,
' CommandTimeout, Parameters (Add(name, OleDbType), AddWithValue, Clear), ExecuteNonQuery,
' Dispose. As in Jet, each ? in the text takes the next parameter by position; names are ignored.
Imports System
Imports System.Collections.Generic
Imports System.IO

Namespace Global.System.Data.OleDb

    Friend Class OleDbCommand
        Implements IDisposable

        Private ReadOnly _Parametros As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Property Connection As OleDbConnection
        Public Property CommandText As String = ""
        Public Property CommandType As CommandType = CommandType.Text
        Public Property CommandTimeout As Integer = 30

        Public ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _Parametros
            End Get
        End Property

        Public Function ExecuteNonQuery() As Integer
            If Connection Is Nothing Then Throw New InvalidOperationException("ExecuteNonQuery: no se ha inicializado la propiedad Connection.")
            Dim filas As Integer
            Connection.Ejecutar(CommandText, _Parametros, filas)
            Return filas
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Friend Enum OleDbType
        Empty = 0
        SmallInt = 2
        [Integer] = 3
        [Single] = 4
        [Double] = 5
        Currency = 6
        [Date] = 7
        BSTR = 8
        [Boolean] = 11
        [Variant] = 12
        [Decimal] = 14
        TinyInt = 16
        BigInt = 20
        [Char] = 129
        WChar = 130
        Numeric = 131
        DBDate = 133
        DBTimeStamp = 135
        VarChar = 200
        VarWChar = 202
    End Enum

    Friend Class OleDbParameter

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Property ParameterName As String
        Public Property Value As Object
        Public Property OleDbType As OleDbType = OleDbType.[Variant]

        ' The value as the provider takes it: a Date parameter turns a text into a date.
        Friend Function ValorEfectivo() As Object
            If OleDbType = OleDbType.Date AndAlso TypeOf Value Is String Then Return CDate(Value)
            Return Value
        End Function

    End Class

    Friend Class OleDbParameterCollection

        Private ReadOnly _Lista As New List(Of OleDbParameter)

        Public Function Add(parameterName As String, oleDbType As OleDbType) As OleDbParameter
            Dim p As New OleDbParameter(parameterName, Nothing)
            p.OleDbType = oleDbType
            _Lista.Add(p)
            Return p
        End Function

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter(parameterName, value)
            _Lista.Add(p)
            Return p
        End Function

        Public Sub Clear()
            _Lista.Clear()
        End Sub

        Friend ReadOnly Property Lista As List(Of OleDbParameter)
            Get
                Return _Lista
            End Get
        End Property

    End Class

End Namespace
