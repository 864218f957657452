' Wraps a set of SQL Server stored procedures that return catalog rows: profile-scoped positions,
' factor types, integration types and payroll types, plus hotel cost, trust, payment-method and
' occupation lookups. Every method follows one pattern. It opens a fresh SqlConnection from
' gCONFIG.CONN_STRING_SIST, builds a stored-procedure command, adds trimmed string or boxed
' numeric parameters, fills a DataTable through a SqlDataAdapter and returns it. The connection
' string is the only shared state and nothing is cached, so the methods can be called in any
' order. On any exception the message appears in a MessageBox with a method label and the function
' returns Nothing, so callers must test the result before reading rows.
Imports ConsoftCore
Imports ConsoftLogic
Imports ConsoftPresentation
Imports ConsoftData
Imports Procnasa
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Namespace ESPIRIT
Partial Public Class CLS_CATALOGOS

#Region "Perfil"

#Region "Puestos"

    ''' <summary>
    ''' Returns the position rows the procedure yields for a user and company. Both keys are trimmed
    ''' first, so " ADMIN " and "ADMIN" send the same value. A Nothing argument makes Trim throw
    ''' inside the Try, which ends in the Catch and yields Nothing instead of an exception.
    ''' </summary>
    Public Shared Function GetCatalogoPuestosASgPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        ' Created outside the Try so the Finally block can reference it on every path, including
        ' failures before the adapter exists.
        Dim tbl As New DataTable
        ' Declared without values, these start as Nothing, and the IsNot Nothing guards in Finally
        ' depend on that.
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            ' Conn is assigned before Open, so if Open fails the Finally block still closes it. If
            ' the constructor itself throws, Conn stays Nothing and the guards skip it.
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            ' CommandTimeout is in seconds, so 30000 lets a slow procedure run about 8.3 hours
            ' (30000 / 3600) before ADO.NET aborts it. Every method here uses the same value.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestosASg_Pfl_"
            ' The connection is already open at this point, so a Nothing argument failing at Trim
            ' still costs one open and close. Add(String, Object) infers the SQL type from the
            ' value, so strings go out as nvarchar.
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' Fill loads the first result set into tbl. Because the connection was opened
            ' explicitly, Fill leaves it open and the Finally block is what closes it.
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            ' Errors are shown to the user, not rethrown. No Return is reached after End Try, so
            ' the function yields Nothing.
            MessageBox.Show("GetCatalogoPuestosASgPfl : " & ex.Message)
        Finally
            ' Cleanup closes the connection first, then disposes the command, table, adapter and
            ' connection. Each guard lets this run even when the Try stopped before that object
            ' was created.
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoPuestosByGrupoPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Grupo As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestosByGrupo_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' Grupo is trimmed like the other keys, so a caller passing a padded group code gets
            ' the same rows as with the bare code.
            cmd.Parameters.Add("@GRUPO", Grupo.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestosByGrupoPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Position lookup filtered by department key. Its parameter list matches
    ''' GetCatalogoPuestosDeptoABCPfl exactly, and the two differ only in the procedure they run.
    ''' </summary>
    Public Shared Function GetCatalogoPuestosDeptoPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveDepto As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestosDeptos_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            ' The department key goes out as @CVEDEPTO, named differently from the CveDepto
            ' argument only by case.
            cmd.Parameters.Add("@CVEDEPTO", CveDepto.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestosDeptoPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the ABC procedure for a department's positions with the same three trimmed keys as
    ''' GetCatalogoPuestosDeptoPfl, so a caller can switch between them without changing its
    ''' arguments.
    ''' </summary>
    Public Shared Function GetCatalogoPuestosDeptoABCPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveDepto As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoPuestosDeptosABC_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVEDEPTO", CveDepto.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoPuestosDeptoABCPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

#Region "Tipos de Factores"

    ''' <summary>
    ''' Factor-type catalog for a user and company. GetCatalogoTiposFactoresByGrupoPfl adds a group
    ''' filter on top of this same pair of keys.
    ''' </summary>
    Public Shared Function GetCatalogoTiposFactoresPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposFactores_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposFactoresPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Factor types limited to one group. It sends the same three parameter names as
    ''' GetCatalogoPuestosByGrupoPfl, but to the factor-type procedure.
    ''' </summary>
    Public Shared Function GetCatalogoTiposFactoresByGrupoPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Grupo As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposFactoresByGrupo_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@GRUPO", Grupo.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposFactoresByGrupoPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

#Region "Tipos de Integración"

    ''' <summary>
    ''' Integration-type catalog, scoped only by the trimmed user and company keys, with no further
    ''' filter.
    ''' </summary>
    Public Shared Function GetCatalogoTiposIntegracionPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposIntegracion_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposIntegracionPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

#Region "Tipos de Nómina"

    Public Shared Function GetCatalogoTiposNominaPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNomina_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNominaPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoTiposNominaPflTodos(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal Tipo As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNominaTodos_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPO", Tipo.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNominaPflTodos : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    Public Shared Function GetEjerciciosTipoNomina(ByVal CveEmpresa As String, ByVal TipoNomina As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetEjerciciosTipoNomina_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", TipoNomina.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetEjerciciosTipoNomina : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatalogoTiposNominaNomiExcelPfl(ByVal Usuario As String, ByVal CveEmpresa As String, ByVal CveTipoNomina As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoTiposNominaNomiExcel_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@TIPONOMINA", CveTipoNomina.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNominaNomiExcelPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

#End Region

#Region "Módulo de Hotel 2.2.4.8 "

    Public Shared Function GetCostosHotel(ByVal CveEmpresa As String,
                                          ByVal CveSucursal As String,
                                          ByVal CveCosto As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CH_GetCostosHotel_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", CveSucursal.Trim)
            cmd.Parameters.Add("@CLAVE_COSTO", CveCosto.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCostosHotel : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends one hotel cost record to the update procedure: four trimmed text keys and eleven
    ''' numeric room and guest figures. It returns whatever rows the procedure selects. If the
    ''' procedure returns no result set, Fill still executes it and tbl comes back with no columns
    ''' or rows. Values are forwarded unchanged, so hues_total is sent as given even when it differs
    ''' from hues_adulto + hues_nino.
    ''' </summary>
    Public Shared Function ActualizaCostosHotel(ByVal CveEmpresa As String,
                                                ByVal CveSucursal As String,
                                                ByVal Clave As String,
                                                ByVal Descripcion As String,
                                                ByVal cantidad As Integer,
                                                ByVal hues_adulto As Integer,
                                                ByVal hues_nino As Integer,
                                                ByVal hues_total As Integer,
                                                ByVal hues_max As Integer,
                                                ByVal ocupadas As Integer,
                                                ByVal porc_ocupadas As Double,
                                                ByVal casa_max As Integer,
                                                ByVal casa_real As Integer,
                                                ByVal disponibles As Integer,
                                                ByVal porc_disponibles As Double) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CH_ActualizaCostosHotel_"
            ' Descripcion is trimmed like the keys, so leading and trailing spaces typed by a user
            ' never reach the database.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", CveSucursal.Trim)
            cmd.Parameters.Add("@CLAVE", Clave.Trim)
            cmd.Parameters.Add("@DESCRIPCION", Descripcion.Trim)
            ' CObj forces the Add(String, Object) overload. A bare Integer would bind to
            ' Add(String, SqlDbType) and be read as a type code rather than a value. Boxed
            ' Integers then go out as int and boxed Doubles as float.
            cmd.Parameters.Add("@HAB_CANTIDAD", CObj(cantidad))
            cmd.Parameters.Add("@HAB_HUES_ADULTO", CObj(hues_adulto))
            cmd.Parameters.Add("@HAB_HUES_NINO", CObj(hues_nino))
            cmd.Parameters.Add("@HAB_HUES_TOTAL", CObj(hues_total))
            cmd.Parameters.Add("@HAB_HUES_MAX", CObj(hues_max))
            cmd.Parameters.Add("@HAB_OCUPADAS", CObj(ocupadas))
            ' The percentages are computed nowhere in this method. With ocupadas = 30 and cantidad
            ' = 40, the caller must itself supply 75 (or 0.75, whichever scale the procedure
            ' expects) for porc_ocupadas.
            cmd.Parameters.Add("@HAB_PORC_OCUPADAS", CObj(porc_ocupadas))
            cmd.Parameters.Add("@HAB_HUES_CASA_MAX", CObj(casa_max))
            cmd.Parameters.Add("@HAB_HUES_CASA_REAL", CObj(casa_real))
            cmd.Parameters.Add("@HAB_DISPONIBLES", CObj(disponibles))
            ' porc_disponibles is also taken as given. Nothing here checks that it and
            ' porc_ocupadas agree with disponibles and ocupadas.
            cmd.Parameters.Add("@HAB_PORC_DISPONIBLES", CObj(porc_disponibles))
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCostosHotel : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

#Region "Fideicomisos  2.2.4.8 "

    ''' <summary>
    ''' Payroll types for the trust module, keyed by the trimmed user and company. The procedure
    ''' name lacks the CATALOGOS segment used by the other payroll-type lookups.
    ''' </summary>
    Public Shared Function GetCatalogoTiposNominaFideicomisosPfl(ByVal Usuario As String, ByVal CveEmpresa As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_GetCatalogoTiposNominaFideicomiso_Pfl_"
            cmd.Parameters.Add("@USUARIO", Usuario.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoTiposNominaFideicomisosPfl : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Trust catalog for a company. Clave and Opcional are both trimmed and forwarded, and how the
    ''' procedure combines them is decided server-side.
    ''' </summary>
    Public Shared Function GetCatalogoFideicomisos(ByVal CveEmpresa As String, ByVal Clave As String, ByVal Opcional As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_GetFideicomisos_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CLAVE", Clave.Trim)
            cmd.Parameters.Add("@OPCIONAL", Opcional.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoFideicomisos : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Cost centers for trusts. FiltroCC is sent as a trimmed string, and the procedure alone
    ''' decides how it narrows the rows.
    ''' </summary>
    Public Shared Function GetCatalogoCentrosCostoFideicomisos(ByVal CveEmpresa As String, ByVal FiltroCC As String) As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_GetCentroCostoFideicomisos_"
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@FILTROCC", FiltroCC.Trim)
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCentrosCostoFideicomisos : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

#Region "Métodos de Pago - STPS - Ocupaciones - 2.2.4.8 "

    ''' <summary>
    ''' Takes no arguments and adds no parameters, so the result depends only on the procedure and
    ''' the database behind CONN_STRING_SIST. No argument can fail at Trim here, and any failure
    ''' comes from connecting or executing.
    ''' </summary>
    Public Shared Function GetCatalogoMetodosPago() As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter

        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CPT_GetCatalogoMetodosPago_"

            ' With no parameters added, the adapter executes the procedure bare, and the same Fill
            ' and Finally cleanup as the other methods applies.
            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl

        Catch ex As Exception
            MessageBox.Show("GetCatalogoMetodosPago : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Parameterless lookup of the occupation catalog. Like GetCatalogoMetodosPago, it returns
    ''' Nothing after showing the message if the connection or procedure fails.
    ''' </summary>
    Public Shared Function GetCatalogoSTPSOcupaciones() As DataTable
        Dim tbl As New DataTable
        Dim Conn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter

        Try
            Conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            Conn.Open()
            cmd = New SqlCommand
            cmd.Connection = Conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CPT_GetCatalogoSTPSOcupaciones_"

            adp = New SqlDataAdapter(cmd)
            adp.Fill(tbl)
            Return tbl

        Catch ex As Exception
            ' The label in the message is the only way to tell which lookup failed, because every
            ' method shows errors the same way.
            MessageBox.Show("GetCatalogoSTPSOcupaciones : " & ex.Message)
        Finally
            If Conn IsNot Nothing Then Conn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            tbl.Dispose()
            If adp IsNot Nothing Then adp.Dispose()
            If Conn IsNot Nothing Then Conn.Dispose()
        End Try
    End Function

#End Region

End Class
End Namespace
