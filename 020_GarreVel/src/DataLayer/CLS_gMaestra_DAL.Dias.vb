Imports System.Data.SqlClient
Imports System.Text

Namespace DataLayer
''' <summary>Los días de pago con recibos de nómina de un periodo en la base del proyecto de origen (xINC120010: filtro por día).</summary>
Partial Public Class CLS_gMaestra_DAL

    ''' <summary>
    ''' Un renglón por fecha de pago (FECHAPAGO, TOTAL de recibos) de los recibos de nómina pagados en el año y los meses
    ''' (lista "1,2") dados, en la base ConnectionString del proyecto. Dia distinto de "0"/"Todos" deja sólo ese día;
    ''' VersionCFDI distinta de "Todos" sólo los XML de esa versión. Origen como GetReceipt: AUDITANET lee el libro SAT,
    ''' RECIBONET la bitácora de timbrado eRecibos, cualquier otro el libro gmaestra.
    ''' </summary>
    Public Function GetCountNominaPerDiaByModulo(ByVal Year As Integer, ByVal Month As String, ByVal Dia As String, ByVal VersionCFDI As String,
                                                 ByVal Origin As String, ByVal ConnectionString As String) As DataTable
        Try
            gMaestra.ConnectionString = ConnectionString
            Dim Meses As List(Of Integer) = Month.Split(","c).Select(Function(m) CInt(m.Trim())).ToList()
            Dim Sql As New StringBuilder
            Dim Fecha As String = "FechaPago"
            Dim Tabla As String
            Dim ConVersion As Boolean = Not String.IsNullOrWhiteSpace(VersionCFDI) AndAlso Not VersionCFDI.Trim.Equals("Todos", StringComparison.OrdinalIgnoreCase)
            Dim ConDia As Boolean = Not String.IsNullOrWhiteSpace(Dia) AndAlso Not Dia.Trim.Equals("0") AndAlso Not Dia.Trim.Equals("Todos", StringComparison.OrdinalIgnoreCase)
            Dim Filtro As New StringBuilder
            If Origin.Equals("RECIBONET") Then
                Tabla = "eRecibos"
                Filtro.Append("Procesado = 1 AND ErrorMessage = 'OK' AND NUM_DOC > 0 ")
                ConVersion = False
            ElseIf Origin.Equals("AUDITANET") Then
                Tabla = gMaestra.GetHeaderTableName(String.Format("{0}SAT", BookName))
                Fecha = "FechaPagoSAT"
                Filtro.Append("NUM_DOC > 0 AND OrigenSAT = 'Recibos de Nómina' ")
                If ConVersion Then Filtro.Append("AND XMLSAT LIKE @VERSION ")
            Else
                Tabla = gMaestra.GetHeaderTableName(BookName)
                Filtro.Append("NUM_DOC > 0 AND Origen = 'Recibos de Nómina' ")
                If ConVersion Then Filtro.Append("AND XML LIKE @VERSION ")
            End If
            Filtro.AppendFormat("AND YEAR({0}) = @ANIO ", Fecha)
            Filtro.AppendFormat("AND MONTH({0}) IN ({1}) ", Fecha, String.Join(",", Meses.Select(Function(m, i) "@MES" & i)))
            If ConDia Then Filtro.AppendFormat("AND DAY({0}) = @DIA ", Fecha)
            Sql.AppendFormat("SELECT CAST({0} AS DATE) AS FECHAPAGO, COUNT(*) AS TOTAL FROM {1} WHERE {2}GROUP BY CAST({0} AS DATE)", Fecha, Tabla, Filtro)

            Using Conexion As New SqlConnection(ConnectionString)
                Conexion.Open()
                Using Comando As New SqlCommand(Sql.ToString, Conexion) With {.CommandTimeout = 9999}
                    Comando.Parameters.AddWithValue("@ANIO", Year)
                    For i As Integer = 0 To Meses.Count - 1
                        Comando.Parameters.AddWithValue("@MES" & i, Meses(i))
                    Next
                    If ConDia Then Comando.Parameters.AddWithValue("@DIA", CInt(Dia.Trim))
                    If ConVersion Then Comando.Parameters.AddWithValue("@VERSION", String.Format("%Version=""{0}""%", VersionCFDI.Trim))
                    Dim Resultado As New DataTable
                    Using Adaptador As New SqlDataAdapter(Comando)
                        Adaptador.Fill(Resultado)
                    End Using
                    Return Resultado
                End Using
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("GetCountNominaPerDiaByModulo:{0}", ex.Message))
        End Try
    End Function

End Class
End Namespace
