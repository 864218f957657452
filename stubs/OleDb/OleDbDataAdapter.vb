' Stand-in for System.Data.OleDb.OleDbDataAdapter (Jet 4.0 / ACE 12.0), which Mono does not
' implement. Compiled into the projects that use it (OleDb.props); Visual Basic takes this type,
' declared in source, before System.Data's. Only what the suite calls: New(selectText,
' connection) and Fill(dataSet, srcTable), which, like the framework's, opens and closes a
' closed connection itself, adds the table and its columns when missing and appends the rows.
Imports System
Imports System.Collections.Generic
Imports System.IO

Namespace Global.System.Data.OleDb

    Friend Class OleDbDataAdapter

        Private ReadOnly _Texto As String
        Private ReadOnly _Conexion As OleDbConnection

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            _Texto = selectCommandText
            _Conexion = selectConnection
        End Sub

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            Dim abrio As Boolean = Not _Conexion.Abierta
            If abrio Then _Conexion.Open()
            Try
                Dim filas As Integer
                Dim resultado As DataTable = _Conexion.Ejecutar(_Texto, New OleDbParameterCollection(), filas)
                Dim destino As DataTable = dataSet.Tables(srcTable)
                If destino Is Nothing Then
                    destino = dataSet.Tables.Add(srcTable)
                End If
                For Each columna As DataColumn In resultado.Columns
                    If Not destino.Columns.Contains(columna.ColumnName) Then destino.Columns.Add(columna.ColumnName, columna.DataType)
                Next
                destino.BeginLoadData()
                For Each fila As DataRow In resultado.Rows
                    Dim nueva As DataRow = destino.NewRow()
                    For Each columna As DataColumn In resultado.Columns
                        nueva(columna.ColumnName) = fila(columna)
                    Next
                    destino.Rows.Add(nueva)
                Next
                destino.EndLoadData()
                destino.AcceptChanges()
                Return resultado.Rows.Count
            Finally
                If abrio Then _Conexion.Close()
            End Try
        End Function

    End Class

End Namespace
