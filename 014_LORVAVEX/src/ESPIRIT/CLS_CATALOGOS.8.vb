' Reads company settings and catalog lists from the system database through stored procedures.
' Each method opens its own connection from gCONFIG.CONN_STRING_SIST, runs one procedure, fills a
' DataTable from it and closes everything in Finally. GetPropiedadesCatalogoCompanias is the only
' method that writes class state: it copies the first result row into private fields and puts
' defaults in for nulls. The shared catalog readers just hand their table to the caller. Errors
' are not rethrown; each method shows the message in a MessageBox and then returns its type's
' default value. Nothing is shared between calls, so they can run in any order.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows.Forms

Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS

#Region "VARIABLES PRIVADAS"
#End Region

#Region "FUNCIONES PUBLICAS"
    ''' <summary>
    ''' Loads one company's configuration and stores it in this instance's fields, so later code on
    ''' the same object can read the values without another query. The method is an instance method
    ''' for that reason, while the catalog readers below are Shared. It also returns the raw table.
    ''' Only the first row is used if the procedure returns several.
    ''' </summary>
    Public Function GetPropiedadesCatalogoCompanias(ByVal CveEmp As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim DR_Row As DataRow
        Dim ADP As SqlDataAdapter

        Try
            ' CONN is still Nothing if the constructor or Open throws. The ?. calls in Finally
            ' rely on that, so they skip cleanup for objects that were never created.
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            ' CommandTimeout is counted in seconds. The same value is copied into every method in
            ' this file.
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_GetPropiedadesCatalogoCompanias_"
            ' Trim removes padding from the key, so "  01 " is sent as "01". If CveEmp is Nothing,
            ' Trim throws after the connection is already open. The Catch shows the error and
            ' Finally still closes the connection.
            CMD.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            ADP = New SqlDataAdapter(CMD)
            ' Fill creates the columns from the procedure's result set. The column names read
            ' below must match what the procedure returns, or Item throws and the Catch takes
            ' over.
            ADP.Fill(DT_Result)

            If Not DT_Result Is Nothing Then
                ' If the company has no row, the fields keep whatever values they held before this
                ' call. They are not reset to the defaults.
                If DT_Result.Rows.Count > 0 Then
                    DR_Row = DT_Result.Rows(0)

                    ' IIf works on Object and evaluates both branches, so DR_Row.Item runs even
                    ' when the value is null. Each flag becomes the stored value, or 0 when the
                    ' column is DBNull. The result is converted to the field's type when it is
                    ' assigned.
                    _CC_APLICA = IIf(Not IsDBNull(DR_Row.Item("CC_APLICA")), DR_Row.Item("CC_APLICA"), 0)
                    _CC_APLICADIASIG = IIf(Not IsDBNull(DR_Row.Item("CC_APLICADIASIG")), DR_Row.Item("CC_APLICADIASIG"), 0)
                    _CC_APLICAFINSEM = IIf(Not IsDBNull(DR_Row.Item("CC_APLICAFINSEM")), DR_Row.Item("CC_APLICAFINSEM"), 0)
                    ' The seven day columns, Monday through Sunday, are read the same way, and
                    ' each defaults to 0 when null.
                    _CC_LUN = IIf(Not IsDBNull(DR_Row.Item("CC_LUN")), DR_Row.Item("CC_LUN"), 0)
                    _CC_MAR = IIf(Not IsDBNull(DR_Row.Item("CC_MAR")), DR_Row.Item("CC_MAR"), 0)
                    _CC_MIE = IIf(Not IsDBNull(DR_Row.Item("CC_MIE")), DR_Row.Item("CC_MIE"), 0)
                    _CC_JUE = IIf(Not IsDBNull(DR_Row.Item("CC_JUE")), DR_Row.Item("CC_JUE"), 0)
                    _CC_VIE = IIf(Not IsDBNull(DR_Row.Item("CC_VIE")), DR_Row.Item("CC_VIE"), 0)
                    _CC_SAB = IIf(Not IsDBNull(DR_Row.Item("CC_SAB")), DR_Row.Item("CC_SAB"), 0)
                    _CC_DOM = IIf(Not IsDBNull(DR_Row.Item("CC_DOM")), DR_Row.Item("CC_DOM"), 0)
                    ' Start and end hours both default to the text "12:00" when null. A company
                    ' without configured hours therefore gets a zero-length window.
                    _CC_HORAINI = IIf(Not IsDBNull(DR_Row.Item("CC_HORAINI")), DR_Row.Item("CC_HORAINI"), "12:00")
                    _CC_HORAFIN = IIf(Not IsDBNull(DR_Row.Item("CC_HORAFIN")), DR_Row.Item("CC_HORAFIN"), "12:00")
                    _CLAVE_AUTOMATICA = IIf(Not IsDBNull(DR_Row.Item("CLAVE_AUTOMATICA")), DR_Row.Item("CLAVE_AUTOMATICA"), 0)
                    ' These two columns are compared as text instead of being checked for DBNull.
                    ' "SI" gives 1 and anything else gives 0, including "NO". The text of a DBNull
                    ' never equals "SI", so a null also yields 0.
                    _RESPETA_CVETRAB = IIf(DR_Row.Item("RESPETA_CVETRAB").ToString() = "SI", 1, 0)
                    _CEROS_CVETRAB = IIf(DR_Row.Item("CEROS_CVETRAB").ToString() = "SI", 1, 0)
                    ' Digit count for worker keys defaults to 6 when the column is null.
                    _DIGITOS_CVETRAB = IIf(Not IsDBNull(DR_Row.Item("DIGITOS_CVETRAB")), DR_Row.Item("DIGITOS_CVETRAB"), 6)

                    _Comman = IIf(Not IsDBNull(DR_Row.Item("COMMAN")), DR_Row.Item("COMMAN"), 0)
                    ' Unlike the numeric flags, this setting keeps the text form and defaults to
                    ' "NO".
                    _Blqbaja = IIf(Not IsDBNull(DR_Row.Item("BLQBAJA")), DR_Row.Item("BLQBAJA"), "NO")
                End If
            End If

            ' The table is returned before Finally runs, and Finally then calls Dispose on the
            ' same object the caller receives.
            Return DT_Result
        Catch ex As Exception
            ' After the message, execution falls out of the function, so the caller gets Nothing
            ' rather than a table.
            MessageBox.Show("GetPropiedadesCatalogoCompanias : " & ex.Message)
        Finally
            ' Close comes before Dispose on the connection. With the null checks, Finally can run
            ' whichever step failed first.
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Asks the database whether a given date is a holiday. It reads only the first row's ESFESTIVO
    ''' column and writes no class fields.
    ''' </summary>
    Public Function GetEsFestivoByFecha(ByVal Fecha As Date) As Boolean
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim DR_Row As DataRow
        Dim ADP As SqlDataAdapter
        ' The default is False, so a date with no row, or a failed query, reads as not a holiday.
        Dim ES_FESTIVO As Boolean

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_GetEsFestivoByFecha_"
            ' The Date is passed as it is, time part included; what the procedure does with the
            ' time is up to it.
            CMD.Parameters.Add("@FECHA", Fecha)
            ADP = New SqlDataAdapter(CMD)
            ADP.Fill(DT_Result)

            If Not DT_Result Is Nothing Then
                If DT_Result.Rows.Count > 0 Then
                    DR_Row = DT_Result.Rows(0)

                    ' A null column falls back to 0, which converts to False when assigned to the
                    ' Boolean. Any non-zero value becomes True.
                    ES_FESTIVO = IIf(Not IsDBNull(DR_Row.Item("ESFESTIVO")), DR_Row.Item("ESFESTIVO"), 0)
                End If
            End If

            Return ES_FESTIVO
        Catch ex As Exception
            ' On error the message is shown and ES_FESTIVO is not returned, so the function's
            ' default result is False.
            MessageBox.Show("GetEsFestivoByFecha : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function
#End Region

#Region "CATÁLOGO DE MÚLTIPLES RAZONES SOCIALES"

#Region "SUCURSALES"

    ''' <summary>
    ''' Returns every branch with no filter. This and the other shared readers follow the same
    ''' steps: open, run one procedure, fill, return, and clean up in Finally.
    ''' </summary>
    Public Shared Function GetCatalogoSucursales() As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursales_"
            ADP = New SqlDataAdapter(CMD)

            ' A procedure with no rows still gives a table that has columns and zero rows, not
            ' Nothing. Nothing comes back only after an error.
            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursales : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoSucursalesByEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoSucursalesByEmpresa_"
            CMD.Parameters.Add("@CVEMP", CveEmpresa.Trim)

            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoSucursalesByEmpresa : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

#End Region

#Region "CRITERIOS ISR"

    ''' <summary>
    ''' Loads the ISR criteria catalog with no parameters and returns it as filled.
    ''' </summary>
    Public Shared Function GetCatalogoCriteriosISR() As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCriteriosISR_"
            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCriteriosISR : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

#End Region

#Region "DEPARTAMENTOS"

    ''' <summary>
    ''' Returns the whole department catalog, covering all companies.
    ''' </summary>
    Public Shared Function GetCatalogoDepartamentos() As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentos_"
            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentos : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoDepartamentosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentosByEmpresa_"
            CMD.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            ADP = New SqlDataAdapter(CMD)
            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentosByEmpresa : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Departments seen by one supervisor. All three keys are trimmed, so a Nothing in any of them
    ''' throws before Fill runs and the call returns Nothing after the message.
    ''' </summary>
    Public Shared Function GetCatalogoDepartamentosBySupervisor(ByVal CveEmpresa As String, ByVal CveSupervisor As String, ByVal CveTipo As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDepartamentosBySupervisor_"
            ' This procedure uses @CVE_EMPRESA with an underscore, unlike the company parameters
            ' elsewhere in this file.
            CMD.Parameters.Add("@CVE_EMPRESA", CveEmpresa.Trim)
            CMD.Parameters.Add("@CVE_SUPERVISOR", CveSupervisor.Trim)
            CMD.Parameters.Add("@TIPO_SUPERVISOR", CveTipo.Trim)
            ADP = New SqlDataAdapter(CMD)
            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDepartamentosBySupervisor : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

#End Region

#Region "PUESTOS"

    ''' <summary>
    ''' Returns the full job position catalog without filtering.
    ''' </summary>
    Public Shared Function GetCatalogoPuestos() As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestos_"
            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestos : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoPuestosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestosByEmpresa_"
            CMD.Parameters.Add("@CVEEMP", CveEmp.Trim)

            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestosByEmpresa : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    Public Shared Function GetCursosDeptoPuestosByEmpresa(ByVal CveEmp As String, ByVal CveCurso As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CPT_GetCursosDeptoPuestosByEmpresa_"
            CMD.Parameters.Add("@CVEEMPRESA", CveEmp.Trim)
            CMD.Parameters.Add("@CVECURSO", CveCurso.Trim)
            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCursosDeptoPuestosByEmpresa : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

#End Region

#Region "CENTROS DE COSTO"
    ''' <summary>
    ''' Returns every cost center, unfiltered.
    ''' </summary>
    Public Shared Function GetCatalogoCentrosCosto() As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCentrosCosto_"
            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCentrosCosto : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoCentrosCostoByEmpresa(ByVal CveEmp As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoCentrosCostoByEmpresa_"
            CMD.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            ADP = New SqlDataAdapter(CMD)
            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCentrosCostoByEmpresa : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

#End Region

#Region "TURNOS"

    ''' <summary>
    ''' Shifts are read from the horarios procedure. Callers asking for turnos get that procedure's
    ''' columns.
    ''' </summary>
    Public Shared Function GetCatalogoTurnos() As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoHorarios_"
            ADP = New SqlDataAdapter(CMD)

            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTurnos : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoTurnosByEmpresa(ByVal CveEmp As String) As DataTable
        Dim CONN As SqlConnection
        Dim CMD As SqlCommand
        Dim DT_Result As New DataTable
        Dim ADP As SqlDataAdapter

        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()

            CMD = New SqlCommand
            CMD.Connection = CONN
            CMD.CommandTimeout = 30000
            CMD.CommandType = CommandType.StoredProcedure

            CMD.CommandText = "sp_CLS_CATALOGOS_GetCatalogoHorariosByEmpresa_"
            CMD.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            ADP = New SqlDataAdapter(CMD)
            ADP.Fill(DT_Result)

            Return DT_Result
        Catch ex As Exception
            ' As in every method here, the error is only shown to the user, so callers must check
            ' for Nothing before binding or iterating the result.
            MessageBox.Show("GetCatalogoTurnosByEmpresa : " & ex.Message)
        Finally
            CONN?.Close()
            CMD?.Dispose()
            DT_Result.Dispose()
            ADP?.Dispose()
            CONN?.Dispose()
        End Try
    End Function

#End Region

#End Region

End Class
End Namespace
