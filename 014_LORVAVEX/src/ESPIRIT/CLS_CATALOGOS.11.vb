' Wraps SQL Server stored procedures for an inspection catalog and for the relations between a
' company's coordinators, supervisors and incidents, each exposed as one shared function. Every
' function follows the same path: it opens its own connection from gCONFIG.CONN_STRING_SIST,
' builds a stored-procedure command, adds the trimmed string arguments as named parameters, fills
' a DataTable through a SqlDataAdapter and returns that table. The functions share no state and
' need no particular call order, because each call creates and releases its own connection,
' command and adapter. Errors are shown to the user in a message box instead of being thrown, so
' callers get Nothing, or False, rather than an exception.
Imports System.Drawing.Drawing2D
Imports LORVAVEX.Datos
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.SqlDbType
Imports System.Data.DataTable
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Drawing

Namespace ESPIRIT

    Partial Public Class CLS_CATALOGOS

#Region "INSPECCION"

        ''' <summary>
        ''' Returns the SAT reference concept catalog rows for the given type, exactly as the
        ''' procedure selects them, with columns defined by the procedure. On any failure the catch
        ''' shows a message and the function ends without reaching Return, so the caller receives
        ''' Nothing. This includes a Nothing Tipo, whose Trim throws.
        ''' </summary>
        Public Shared Function GetCatalogoConceptosReferenciasSAT(ByVal Tipo As String) As System.Data.DataTable
            ' Declared without initial values so the Finally block can skip them with ?. when a
            ' step throws before they are assigned, for example when the connection string is
            ' rejected or Open fails.
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            ' Created before the Try, so it already exists when the Finally block runs, even if
            ' the connection never opens.
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                ' Opened explicitly, so network or login errors surface here and are reported by
                ' the catch below.
                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                ' CommandTimeout is measured in seconds, so 30000 lets one procedure call run for
                ' more than eight hours before ADO.NET cancels it. Every function in this class
                ' uses the same value.
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoConceptosReferenciaSAT_"

                ' The argument is trimmed before it is sent, so " A " and "A" reach the procedure
                ' as the same value. The parameter name must match the procedure's declaration
                ' exactly.
                SqlCmd.Parameters.Add("@TIPO", Tipo.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                ' The connection is already open, so Fill leaves it open after reading, and the
                ' Finally block is what closes it.
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                ' The prefix identifies which query failed. Nothing is logged or rethrown, so
                ' execution continues into Finally and then out of the function.
                MessageBox.Show("CLS_GENERAL.GetCatalogoConceptosReferenciasSAT : " & ex.Message)
            Finally
                ' Runs on both the success and the failure path. The null-conditional calls skip
                ' any object that was never assigned because an earlier step threw.
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Asks the procedure whether form CveFor exists for company CveEmp and converts the EXISTE
        ''' column of the first returned row to a Boolean. The result is False when no row comes
        ''' back, when EXISTE is DBNull, or when the call fails.
        ''' </summary>
        Public Shared Function GetExisteFormulariosEmpresa(ByVal CveEmp As String, ByVal CveFor As String) As Boolean
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            ' Starts as False, which is the value returned when the result set is empty.
            Dim resultado As Boolean

            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_GetExisteFormulariosEmpresa_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVEFOR", CveFor.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                ' Only the first row is read, and any further rows the procedure returns are
                ' ignored.
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        Dim row As DataRow = dt.Rows(0)

                        ' IIf evaluates both branches and yields an Object, which is converted to
                        ' Boolean on assignment. An EXISTE of 1 gives True, 0 gives False, and
                        ' DBNull falls back to 0 and so False. If the column is missing, the
                        ' lookup throws and the catch reports it.
                        resultado = IIf(Not IsDBNull(row("EXISTE")), row("EXISTE"), 0)
                    End If
                End If

                Return resultado

            Catch ex As Exception
                ' After this message the function leaves the Try without a Return, so the Boolean
                ' default False reaches the caller, the same answer it gets for a form that does
                ' not exist.
                MessageBox.Show("GetExisteFormulariosEmpresa : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the supervisors linked to the coordinator CveTra within company CveEmp, as rows
        ''' shaped by the procedure. An empty table means the procedure found no links.
        ''' </summary>
        Public Shared Function GetSupervisorByCoordinador(ByVal CveEmp As String, ByVal CveTra As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetSupervisorByCoordinador_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVETRA", CveTra.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                ' The returned table holds whatever the single result set of the procedure
                ' contains; later result sets, if any, are not read into it.
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetSupervisorByCoordinador : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Takes the same two keys as GetSupervisorByCoordinador but calls a separate help
        ''' procedure and returns its rows unchanged.
        ''' </summary>
        Public Shared Function GetSupervisorAyuda(ByVal CveEmp As String, ByVal CveTra As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetSupervisorAyuda_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVETRA", CveTra.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetSupervisorAyuda : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Links supervisor CveSuper to coordinator CveCoor in company CveEmp. The write runs
        ''' through adapter.Fill, so any status row the procedure selects comes back in the table.
        ''' If the procedure selects nothing, the table has no rows and no columns.
        ''' </summary>
        Public Shared Function InsertSupervisorByCoordinador(ByVal CveEmp As String, ByVal CveCoor As String, ByVal CveSuper As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_InsertSupervisorByCoordinador_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVECOOR", CveCoor.Trim)
                ' Parameters are matched by name, so swapping CveCoor and CveSuper at a call site
                ' swaps the roles saved, with no error raised.
                SqlCmd.Parameters.Add("@CVESUPER", CveSuper.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("InsertSupervisorByCoordinador : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Removes the link between one supervisor and one coordinator. It takes the same three
        ''' keys as InsertSupervisorByCoordinador, so a link can be undone with the values used to
        ''' create it.
        ''' </summary>
        Public Shared Function BorrarSupervisorByCoordinador(ByVal CveEmp As String, ByVal CveCoor As String, ByVal CveSuper As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_BorrarSupervisorByCoordinador_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVECOOR", CveCoor.Trim)
                SqlCmd.Parameters.Add("@CVESUPER", CveSuper.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                ' As with the insert, the outcome of the delete is known only through the rows the
                ' procedure selects; an empty table does not by itself show whether anything was
                ' removed.
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("BorrarSupervisorByCoordinador : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Sends only the company and coordinator keys, with no supervisor key, so what gets
        ''' removed is decided entirely by the procedure.
        ''' </summary>
        Public Shared Function BorrarRelCoordinador(ByVal CveEmp As String, ByVal CveCoor As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_BorrarRelCoordinador_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVECOOR", CveCoor.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("BorrarRelCoordinador : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Lists the coordinators of one company using a single trimmed key.
        ''' </summary>
        Public Shared Function GetCoordinadorByEmpresa(ByVal CveEmp As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetCoordinadorByEmpresa_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetCoordinadorByEmpresa : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Filters coordinators by company, type and coordinator key. All three values are always
        ''' sent trimmed, so an empty string reaches the procedure as an empty value rather than
        ''' being left out.
        ''' </summary>
        Public Shared Function GetCoordinadorByEmpresaTipo(ByVal CveEmp As String, ByVal Tipo As String, ByVal CveCoor As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetCoordinadorByEmpresaTipo_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@TIPO", Tipo.Trim)
                SqlCmd.Parameters.Add("@CVECOOR", CveCoor.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetCoordinadorByEmpresaTipo : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Lists the supervisors of one company. GetSupervisorByEmpresaByTipo calls this same
        ''' procedure.
        ''' </summary>
        Public Shared Function GetSupervisorByEmpresa(ByVal CveEmp As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetSupervisorByEmpresa_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetSupervisorByEmpresa : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Narrows the company's supervisors to the one identified by CveSup. An unknown key
        ''' returns an empty table rather than Nothing, while a failure returns Nothing.
        ''' </summary>
        Public Shared Function GetSupervisorByEmpresaBySuper(ByVal CveEmp As String, ByVal CveSup As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetSupervisorByEmpresaBySuper_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVESUP", CveSup.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetSupervisorByEmpresaBySuper : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the incidents related to supervisor CveSup within company CveEmp.
        ''' </summary>
        Public Shared Function GetIncidenciasBySupervisor(ByVal CveEmp As String, ByVal CveSup As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetIncidenciasBySupervisor_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVESUP", CveSup.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetIncidenciasBySupervisor : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Help-list counterpart of GetIncidenciasBySupervisor. It sends the same two keys to a
        ''' separate procedure.
        ''' </summary>
        Public Shared Function GetIncidenciasHelpBySupervisor(ByVal CveEmp As String, ByVal CveSup As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetIncidenciasHelpBySupervisor_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVESUP", CveSup.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("GetIncidenciasHelpBySupervisor : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Applies operation code Oper to the link between supervisor CveSup and incident CveInc in
        ''' company CveEmp. The values Oper accepts are defined by the procedure. Like the other
        ''' writes, it runs through Fill and returns whatever result set the procedure selects.
        ''' </summary>
        Public Shared Function ActualizaIncidenciaBySupervisor(ByVal Oper As String, ByVal CveEmp As String, ByVal CveSup As String, ByVal CveInc As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_ActualizaIncidenciaBySupervisor_"

                ' For a stored-procedure command, parameters are bound by name, so the order of
                ' these four Add calls does not affect which value each procedure parameter
                ' receives.
                SqlCmd.Parameters.Add("@OPER", Oper.Trim)
                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)
                SqlCmd.Parameters.Add("@CVESUP", CveSup.Trim)
                SqlCmd.Parameters.Add("@CVEINC", CveInc.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("ActualizaIncidenciaBySupervisor : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the company's supervisors by running the same procedure as
        ''' GetSupervisorByEmpresa with the trimmed company key.
        ''' </summary>
        Public Shared Function GetSupervisorByEmpresaByTipo(ByVal CveEmp As String, ByVal Tipo As String, ByVal Usuario As String) As System.Data.DataTable
            Dim SqlCnn As SqlConnection
            Dim SqlCmd As SqlCommand
            Dim adapter As SqlDataAdapter
            Dim dt As New DataTable
            Try
                SqlCnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

                SqlCnn.Open()

                SqlCmd = New SqlCommand
                SqlCmd.Connection = SqlCnn
                SqlCmd.CommandTimeout = 30000
                SqlCmd.CommandType = CommandType.StoredProcedure
                SqlCmd.CommandText = "sp_REL_GetSupervisorByEmpresa_"

                SqlCmd.Parameters.Add("@CVEEMP", CveEmp.Trim)

                adapter = New SqlDataAdapter(SqlCmd)
                adapter.Fill(dt)

                Return dt

            Catch ex As Exception
                ' The message names this function rather than the procedure it runs, so a failure
                ' here reads differently from one in GetSupervisorByEmpresa, even though both call
                ' the same procedure.
                MessageBox.Show("GetSupervisorByEmpresaByTipo : " & ex.Message)
            Finally
                SqlCnn?.Close()
                SqlCmd?.Dispose()
                dt.Dispose()
                adapter?.Dispose()
                SqlCnn?.Dispose()
            End Try
        End Function

#End Region

    End Class

End Namespace
