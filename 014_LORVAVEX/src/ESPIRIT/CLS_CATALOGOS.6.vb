' Shared functions that read lookup tables and a few per-company settings from the system database
' through stored procedures. Each call opens its own SqlConnection from gCONFIG.CONN_STRING_SIST
' and builds a stored-procedure command. It fills a new DataTable with a SqlDataAdapter, then
' closes and disposes everything in Finally. No connection or state is shared between calls, so
' they can be made in any order. String keys are trimmed before they are sent, and a failure is
' shown in a MessageBox prefixed with the function's name rather than thrown, so callers must be
' ready for an empty or Nothing result.
Imports System.Data.SqlClient

Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS


#Region "Pantallas"

#Region "Bloqueos"


    ''' <summary>
    ''' Tells whether a screen is locked for a company. Both keys are trimmed, so a Nothing argument
    ''' throws inside the Try. That shows a message and the function returns True.
    ''' </summary>
    Public Shared Function GetBloqueoByPantalla(ByVal CveEmp As String, ByVal CvePant As String) As Boolean
        ' The objects are declared outside the Try so that Finally can reach them. Any of them is
        ' still Nothing if an earlier step throws, such as a bad connection string or a failed
        ' Open, which is why Finally uses the ?. operator on them.
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        ' Dt is created before the Try, so Dt.Dispose in Finally can never run against Nothing.
        Dim Dt As DataTable = New DataTable
        Dim Row As DataRow
        ' The default of False means that when the procedure finds no matching row, the screen
        ' counts as not locked.
        Dim bResult As Boolean = False
        Try
            ' A new connection is opened on every call, and SqlClient's connection pooling reuses
            ' the physical connection when the connection string is the same.
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            ' SqlCommand.CommandTimeout is in seconds, so 30000 lets the procedure run for a
            ' little over eight hours before the command gives up.
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetBloqueoByPantalla_"
            ' The parameter names must match the procedure's own names. The two-argument Add
            ' infers the SQL type from the value, here a string, and trimming sends " 01 " as
            ' "01".
            Cmd.Parameters.Add("@CVE_EMP", CveEmp.Trim)
            Cmd.Parameters.Add("@CVE_PAN", CvePant.Trim)
            Da = New SqlDataAdapter(Cmd)
            ' The connection is already open, so Fill leaves it open after running the procedure,
            ' and the Close in Finally is what ends it.
            Da.Fill(Dt)

            ' Dt is never Nothing at this point, so the test that matters is the row count. Only
            ' the first row is read and any extra rows are ignored.
            If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                Row = Dt.Rows(0)
                ' IIf gives back the Object 1 or 0, which converts to Boolean. A BLOQUEO of "SI"
                ' gives 1 and so True, while any other text, such as "NO", gives 0 and so False.
                bResult = IIf(Row.Item("BLOQUEO") = "SI", 1, 0)
            End If

            ' The Return is inside the Try, so Finally still closes and disposes the objects
            ' before the caller receives the value.
            Return bResult
        Catch ex As Exception
            ' The error is not rethrown. The user sees the message, and the screen is then reported
            ' as locked. The other methods end without a Return and give back Nothing.
            MessageBox.Show("GetBloqueoByPantalla : " & ex.Message)
            Return True
        Finally
            ' Finally runs on success, on error and after each Return. The connection is closed
            ' before the command, table and adapter are disposed, and the connection is disposed
            ' last.
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

#End Region

#Region "Ajuste"


    ''' <summary>
    ''' Runs the month catalogue procedure with no parameters and returns every row and column it
    ''' selects, in the order the procedure gives them.
    ''' </summary>
    Public Shared Function GetCatalogoMeses() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoMeses_"
            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoMeses : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the adjustment concepts for one type. Tipo is trimmed before it is sent, so a Nothing
    ''' Tipo throws a NullReferenceException inside the Try and leads to the message path.
    ''' </summary>
    Public Shared Function GetConceptosAjustes(ByVal Tipo As String) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetConceptosAjustes_"

            ' Surrounding spaces in Tipo are removed, so " A " and "A" ask the procedure for the
            ' same rows.
            Cmd.Parameters.Add("@TIPO", Tipo.Trim)


            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetConceptosAjustes : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Reads the APLICA setting for one company from the first row the procedure returns and gives
    ''' it back as text.
    ''' </summary>
    Public Shared Function GetAplicaSegmentoByEmpresa(ByVal cveemp As String) As String
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Dim Row As DataRow
        ' Resultado starts as Nothing and is set only when a row exists, so a company with no row
        ' gives back Nothing, not "NO".
        Dim Resultado As String
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GetAplicaSegmentoByEmpresa_"
            ' This procedure takes the company key as @CVEEMP, without the underscore that the
            ' lock check uses in @CVE_EMP.
            Cmd.Parameters.Add("@CVEEMP", cveemp.Trim)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)

            If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                Row = Dt.Rows(0)
                ' IIf evaluates both branches before choosing, so the column is always read. A
                ' DBNull value becomes "NO", and a stored value is converted to String and
                ' returned unchanged.
                Resultado = IIf(Not IsDBNull(Row.Item("APLICA")), Row.Item("APLICA"), "NO")
            End If

            Return Resultado
        Catch ex As Exception
            MessageBox.Show("GetAplicaSegmentoByEmpresa : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

#Region "Datos Extras"

#End Region

#Region "Grl Recibos"

    ''' <summary>
    ''' Returns the payment receipt catalogue filtered by the trimmed receipt key. The procedure
    ''' name must match the database object exactly, even though it differs from this method's name.
    ''' </summary>
    Public Shared Function GetCatalogoRecibos(ByVal CveRec As String) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CLS_CATALOGOS_GetCataloRecibosPago_"
            ' A Nothing CveRec throws here inside the Try, so the procedure is never called and
            ' the user sees the message.
            Cmd.Parameters.Add("@CVEREC", CveRec.Trim)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRecibos : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    Public Shared Function ConfigDatosExtras(ByVal query As String) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_DAT_Config_DatosExtras_"
            ' The text goes in as a parameter value, not as command text, so the command itself
            ' stays the fixed procedure call; what the procedure does with the value is decided on
            ' the server.
            Cmd.Parameters.Add("@query", query.Trim)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("ConfigDatosExtras : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function
#End Region

#Region "Aspirantes"


#End Region

#Region "Relojes"

    ''' <summary>
    ''' Returns the operation mode catalogue from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoModoOperacion() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CAT_GetModoOperacion_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoModoOperacion : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the hiring regime catalogue from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoRegimenContratacion() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CAT_GetRegimenContratacion_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRegimenContratacion : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the hiring regime catalogue, but it calls the separate AF procedure, so the
    ''' two lists can differ in rows or columns.
    ''' </summary>
    Public Shared Function GetCatalogoRegimenContratacionAF() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CAT_GetRegimenContratacionAF_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRegimenContratacionAF : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the catalogue of workday types from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoTiposJornada() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CAT_GetTiposJornada_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposJornada : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the clock configuration rows from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoRelojes() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_GRL_GetRelojesConfig_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoRelojes : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the catalogue of movement types from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoTiposMovimientos() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_RH_GetTiposMovimientos_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposMovimientos : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the bank catalogue from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoBancos() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CAT_GetCatalogoBancos_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoBancos : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the tax regime catalogue from a procedure that takes no parameters.
    ''' </summary>
    Public Shared Function GetRegimenFiscalSAT() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CAT_GetRegimenFiscalSAT_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetRegimenFiscalSAT : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns clock kardex rows for one worker in one company. Both keys are trimmed, so a Nothing
    ''' value in either one ends in the message path before the procedure runs.
    ''' </summary>
    Public Shared Function GetRelojKardexByTrabajadorABC_(ByVal Clave_Trabajador As String, ByVal Clave_Empresa As String) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_REL_GetRelojKardexByTrabajadorABC_"
            ' The procedure matches parameters by name, so the order of these two Add calls does
            ' not matter.
            Cmd.Parameters.Add("@CLAVE_TRABAJADOR", Clave_Trabajador.Trim)
            Cmd.Parameters.Add("@CLAVE_EMPRESA", Clave_Empresa.Trim)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetRelojKardexByTrabajadorABC_ : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    Public Shared Function GetRelojSupervisores(ByVal CveEmpresa As String) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_REL_GetSupervisores_"
            Cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetRelojSupervisores : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Like GetRelojSupervisores, but it also sends a numeric type that narrows the result on the
    ''' server.
    ''' </summary>
    Public Shared Function GetRelojSupervisoresByTipo(ByVal CveEmpresa As String, ByVal Tipo As Integer) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_REL_GetSupervisoresByTipo_"
            Cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            ' Tipo is an Integer, so it cannot be Nothing and is not trimmed. The two-argument Add
            ' infers an integer SQL parameter from it.
            Cmd.Parameters.Add("@TIPO", Tipo)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetRelojSupervisores : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the supervisors-only procedure for one trimmed company key and returns its rows
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetRelojSupervisoresOnly(ByVal CveEmpresa As String) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_REL_GetSupervisoresOnly_"
            Cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetRelojSupervisoresOnly : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

#End Region

#Region "Crear RH"


    ''' <summary>
    ''' Returns the contract type catalogue for all companies from a procedure that takes no
    ''' parameters.
    ''' </summary>
    Public Shared Function GetTiposContratos() As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CLS_CATALOGOS_GetTiposContratos_"

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetTiposContratos : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function

    Public Shared Function GetTiposContratosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim Conn As SqlConnection
        Dim Cmd As SqlCommand
        Dim Da As SqlDataAdapter
        Dim Dt As DataTable = New DataTable
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            Cmd = New SqlCommand
            Cmd.Connection = Conn
            Cmd.CommandTimeout = 30000
            Cmd.CommandType = CommandType.StoredProcedure
            Cmd.CommandText = "sp_CLS_CATALOGOS_GetTiposContratosByEmpresa_"
            Cmd.Parameters.Add("@CVEEMP", CveEmp.Trim)

            Da = New SqlDataAdapter(Cmd)
            Da.Fill(Dt)
            Return Dt
        Catch ex As Exception
            MessageBox.Show("GetTiposContratosByEmpresa : " & ex.Message)
        Finally
            Conn?.Close()
            Cmd?.Dispose()
            Dt.Dispose()
            Da?.Dispose()
            Conn?.Dispose()
        End Try
    End Function
#End Region

#End Region

End Class
End Namespace
