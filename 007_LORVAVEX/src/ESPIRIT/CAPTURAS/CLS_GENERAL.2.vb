' Wraps a set of SQL Server stored procedures behind static and instance methods, each of which
' opens its own connection from gCONFIG.CONN_STRING_SIST, runs one procedure and closes the
' connection before returning. No connection, command or table is shared between calls, so the
' methods can be called in any order. Read methods fill and return a DataTable; write methods run
' their procedure and return 0 or Nothing. Every method that reaches the database catches any
' exception, shows it in a message box and then falls through to the default value of its return
' type. ActualizaEntidades is the only one that reads instance fields, so those must be set before
' it is called.
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

    ''' <summary>
    ''' Returns the rows the procedure yields for one entity key. Clave is sent untrimmed, unlike
    ''' most keys in this class, so any surrounding spaces reach the procedure as they are.
    ''' </summary>
    Public Shared Function GetCatMunicipioByEntidad(ByVal Clave As String) As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable

        Try

            ' A fresh connection is made on each call. If the constructor throws, cnn stays
            ' Nothing and the guarded cleanup below skips it.
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            ' CommandTimeout is in seconds, so 30000 allows a single call to run for about 8 hours
            ' 20 minutes before it times out.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAT_GetMunicipiosByEntidadesFed_"
            ' The parameter name must match the one the procedure declares. Its SQL type is
            ' inferred from the .NET value, which is NVarChar for a String.
            cmd.Parameters.Add("@CLAVE_ENTIDAD", Clave)

            dta = New SqlDataAdapter(cmd)
            ' Fill finds the connection already open and leaves it open. It adds one column per
            ' result-set column and one row per returned row.
            dta.Fill(dtb)

            ' The Finally block runs after this Return has captured the table reference.
            Return dtb

        Catch ex As Exception
            ' The message box is modal and blocks the caller until it is dismissed. Execution then
            ' reaches End Function with no Return, so the caller receives Nothing and must check
            ' for it before reading rows.
            MessageBox.Show("CLS_GENERAL.GetCatMunicipioByEntidad : " & ex.Message)
        Finally
            ' Reference locals start as Nothing in VB. These guards skip cleanup for objects that
            ' were never created because an earlier step threw.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    Public Shared Function GetCatEntidades(ByVal Clave As String) As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable

        Try

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAT_GetEntidadesFed_"
            cmd.Parameters.Add("@CLAVE_ENTIDAD", Clave)

            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)

            Return dtb

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatEntidades : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Instance method that sends the object's entity fields and the current user's login to the
    ''' update procedure. If any string field or gUSUARIO.Login is Nothing, Trim throws a
    ''' NullReferenceException, which is caught and shown. The function then yields the Integer
    ''' default 0, the same value as success, so a failure is visible only through the message box.
    ''' </summary>
    Public Function ActualizaEntidades() As Integer
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable

        Try

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAT_ActualizaEntidades_"
            ' The string fields are trimmed before sending. _Porcentaje is sent as is, so its SQL
            ' type follows the field's own .NET type.
            cmd.Parameters.Add("@CLAVE_ENTIDAD", Me._CveEntidad.Trim)
            cmd.Parameters.Add("@DESCRIPCION", Me._Descripcion.Trim)
            cmd.Parameters.Add("@ABREVIACION", Me._Abreviacion.Trim)
            cmd.Parameters.Add("@PORCENTAJE", Me._Porcentaje)
            ' The login comes from the global gUSUARIO, which has to be populated before this
            ' call.
            cmd.Parameters.Add("@USUARIO", gUSUARIO.Login.Trim)

            dta = New SqlDataAdapter(cmd)
            ' Fill is used here only to execute the procedure. Any rows it returns go into dtb,
            ' which is disposed in Finally without being read.
            dta.Fill(dtb)

            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ActualizaEntidades : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Forwards to GetCatalogosEscolaridad unchanged, so both names return the same table, or
    ''' Nothing on failure.
    ''' </summary>
    Public Function GetCatalogosEscolaridad_() As DataTable
        Return Me.GetCatalogosEscolaridad()
    End Function

    ''' <summary>
    ''' Reads the whole schooling catalogue with no parameters and shows a wait cursor while the
    ''' query runs.
    ''' </summary>
    Public Function GetCatalogosEscolaridad() As DataTable

        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Dim i As Integer
        Dim dc As DataColumn

        Try

            ' The wait cursor is set back to the default once the rows have been read.
            Cursor.Current = Cursors.WaitCursor

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAP_GetCatalogosEscolaridad_"

            ' The procedure executes here and again inside Fill below. Only the second run's rows
            ' land in dtb, so any side effect in the procedure happens twice per call.
            i = cmd.ExecuteNonQuery
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)

            Cursor.Current = Cursors.Default

            Return dtb

        Catch ex As Exception
            MessageBox.Show("GetCatalogosEscolaridad : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Declared without an As clause, so the function returns Object, and since no Return is
    ''' reached it yields Nothing on both success and failure. Both values are sent untrimmed.
    ''' </summary>
    Public Function InsertCatalogosEscolaridad(ClaveEscolaridad As String, NombreEscolaridad As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try

            Cursor.Current = Cursors.WaitCursor

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAP_InsertCatalogosEscolaridad_"
            cmd.Parameters.Add("@CLAVE_ESCOLARIDAD", ClaveEscolaridad)
            cmd.Parameters.Add("@NOMBRE_ESCOLARIDAD", NombreEscolaridad)
            ' ExecuteNonQuery runs the insert and returns the number of affected rows, which is
            ' stored in i.
            i = cmd.ExecuteNonQuery

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("InsertCatalogosEscolaridad : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Mirrors InsertCatalogosEscolaridad with the same two parameter names but calls the update
    ''' procedure. It likewise returns Nothing as an Object whatever the outcome.
    ''' </summary>
    Public Function UpdateCatalogosEscolaridad(ClaveEscolaridad As String, NombreEscolaridad As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try

            Cursor.Current = Cursors.WaitCursor

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAP_UpdateCatalogosEscolaridad_"
            cmd.Parameters.Add("@CLAVE_ESCOLARIDAD", ClaveEscolaridad)
            cmd.Parameters.Add("@NOMBRE_ESCOLARIDAD", NombreEscolaridad)
            ' The affected-row count from the update is kept in i.
            i = cmd.ExecuteNonQuery

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogosEscolaridad : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Forwards to GetCatalogosCarreras unchanged.
    ''' </summary>
    Public Function GetCatalogosCarreras_() As DataTable
        Return Me.GetCatalogosCarreras()
    End Function

    ''' <summary>
    ''' Reads the career catalogue using the same double execution as GetCatalogosEscolaridad: once
    ''' through ExecuteNonQuery and again through Fill.
    ''' </summary>
    Public Function GetCatalogosCarreras() As DataTable

        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Dim i As Integer
        Dim dc As DataColumn

        Try

            Cursor.Current = Cursors.WaitCursor

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAP_GetCatalogosCarreras_"

            ' This first run's result is not what the caller gets; the returned rows come from the
            ' Fill that follows.
            i = cmd.ExecuteNonQuery
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)

            Cursor.Current = Cursors.Default

            Return dtb

        Catch ex As Exception
            MessageBox.Show("GetCatalogosEscolaridad : " & ex.Message)
        Finally
            ' This cleanup disposes the connection before the adapter. It does not call Dispose on
            ' dtb.
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
        End Try

    End Function

    Public Function InsertCatalogosCarrera(ClaveEscolaridad As String, NombreEscolaridad As String, LigaEscolaridad As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try

            Cursor.Current = Cursors.WaitCursor

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAP_InsertCatalogosCarrera_"
            cmd.Parameters.Add("@CLAVE_CARRERA", ClaveEscolaridad)
            cmd.Parameters.Add("@NOMBRE_CARRERA", NombreEscolaridad)
            cmd.Parameters.Add("@LIGA_ESCOLARIDAD", LigaEscolaridad)
            ' ExecuteNonQuery runs the insert and stores the affected-row count in i.
            i = cmd.ExecuteNonQuery

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("InsertCatalogosEscolaridad : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three values, in the same order, as InsertCatalogosCarrera and sends them
    ''' untrimmed to the update procedure.
    ''' </summary>
    Public Function UpdateCatalogosCarreras(ClaveCarrera As String, NombreCarrera As String, LigaEscolaridad As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try

            Cursor.Current = Cursors.WaitCursor

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAP_UpdateCatalogosCarrera_"
            cmd.Parameters.Add("@CLAVE_CARRERA", ClaveCarrera)
            cmd.Parameters.Add("@NOMBRE_CARRERA", NombreCarrera)
            cmd.Parameters.Add("@LIGA_ESCOLARIDAD", LigaEscolaridad)
            i = cmd.ExecuteNonQuery

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            MessageBox.Show("UpdateCatalogosCarreras : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns every row the procedure yields, with no filter parameters, or Nothing after a caught
    ''' failure.
    ''' </summary>
    Public Shared Function GetOrigenRecursos() As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()
            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAT_GetOrigenRecursos_"

            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)

            Return dtb

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetOrigenRecursos : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends a trimmed company key and worker key to the delete procedure and executes it through
    ''' Fill. The method returns 0 both on success and after a caught failure, including the
    ''' NullReferenceException raised when either key is Nothing.
    ''' </summary>
    Public Shared Function BorraTrabajadorDatosExtras(CveEmp As String, CveTrab As String) As Integer
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAP_BorraTrabajadorDatosExtras_"
            ' Company first, then worker; the keys are bound by name, so this order in code does
            ' not matter to the procedure.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CveTrab.Trim)
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)

            Return 0

        Catch ex As Exception
            MessageBox.Show("BorraTrabajadorDatosExtras : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' All five filters are trimmed, so none may be Nothing. An empty string is sent as an empty
    ''' value, not as SQL NULL. How the branch, department, personnel and type filters combine is
    ''' decided inside the procedure.
    ''' </summary>
    Public Shared Function GetEmpleadosDocsVarios(ByVal CveEmpresa As String, ByVal FiltroSuc As String, ByVal FiltroDepto As String, ByVal FiltroPersonal As String, ByVal TipoCon As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CON_GetEmpleadosDocsVarios_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@FILTROSUC", FiltroSuc.Trim)
            cmd.Parameters.Add("@FILTRODEPTO", FiltroDepto.Trim)
            cmd.Parameters.Add("@FILTROPERSONAL", FiltroPersonal.Trim)
            cmd.Parameters.Add("@TIPOCON", TipoCon.Trim)
            dta = New SqlDataAdapter(cmd)
            ' The result table is shaped entirely by the procedure's result set and has no
            ' predefined columns.
            dta.Fill(dtb)

            Return dtb

        Catch ex As Exception
            MessageBox.Show("GetEmpleadosDocsVarios : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the rows the procedure yields for one trimmed company key, or Nothing after a caught
    ''' failure.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Try

            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            cmd = New SqlCommand
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)

            Return dtb

        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the procedure's rows for a trimmed company and worker pair. The caller interprets
    ''' them; this method only passes them through.
    ''' </summary>
    Public Shared Function ValidaTrabBorradoFisico(ByVal CveEmpresa As String, ByVal CveTrab As String) As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable

        Try

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_GRL_ValidaBorradoFisico_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVETRABAJADOR", CveTrab.Trim)
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)
            Return dtb

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.ValidaTrabBorradoFisico : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The worker key comes first here, while ValidaTrabBorradoFisico and
    ''' BorraTrabajadorDatosExtras take the company first. Swapping the two arguments would send
    ''' each key under the other's parameter name. The method returns 0 on success and after a
    ''' caught failure.
    ''' </summary>
    Public Shared Function MarcaTrabajadorCalculo(ByVal CveTrabajador As String, ByVal CveEmpresa As String) As Integer
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable

        Try

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CLS_TRABAJADORES_MarcaTrabajadorCalculo_"
            cmd.Parameters.Add("@CVETRABAJADOR", CveTrabajador.Trim)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            dta = New SqlDataAdapter(cmd)
            ' Fill only executes the procedure; any rows it returns are discarded with dtb in
            ' Finally.
            dta.Fill(dtb)

            Return 0

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.MarcaTrabajadorCalculo : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no filters and returns whatever rows the procedure yields.
    ''' </summary>
    Public Shared Function GetNumeroEmpleados() As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable

        Try

            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CLS_TRABAJADORES_GetNumeroEmpleados_"
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)

            Return dtb

        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetNumeroEmpleados : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Narrows the employee count query to one trimmed company key.
    ''' </summary>
    Public Shared Function GetNumeroEmpleadosEmpresa(ByVal CveEmpresa As String) As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_TRABAJADORES_GetNumeroEmpleadosEmpresa_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)
            Return dtb
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetNumeroEmpleadosEmpresa : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Narrows it further to a trimmed branch key within that company. Both keys must be
    ''' non-Nothing, or Trim throws and the method returns Nothing.
    ''' </summary>
    Public Shared Function GetNumeroEmpleadosEmpresaSucursal(ByVal CveEmpresa As String, ByVal CveSucursal As String) As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_TRABAJADORES_GetNumeroEmpleadosEmpresaSucursal_"
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            cmd.Parameters.Add("@CVESUCURSAL", CveSucursal.Trim)
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)
            Return dtb
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetNumeroEmpleadosEmpresaSucursal : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

    Public Shared Function GetPropiedadesDocumento(ByVal Clave As String) As DataTable
        Dim cnn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim dta As SqlDataAdapter
        Dim dtb As DataTable = New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetPropiedadesDocumento_"
            cmd.Parameters.Add("@CLAVE", Clave)
            dta = New SqlDataAdapter(cmd)
            dta.Fill(dtb)
            Return dtb
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetPropiedadesDocumento : " & ex.Message)
        Finally
            If cnn IsNot Nothing Then cnn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dtb.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function

End Class
End Namespace
