' Reads and writes declaration data through SQL Server stored procedures, and copies the contents
' of a WinForms DataGrid into a new Excel workbook. The only state the methods share is the
' connection string in gCONFIG.CONN_STRING_SIST. Each call opens and closes its own connection, so
' the methods can be called in any order. Every database method builds a stored-procedure command
' with the same timeout and binds its parameters by name. It then either fills a DataTable through
' a SqlDataAdapter or runs ExecuteNonQuery. Errors are shown in a MessageBox that names the
' method.
Imports System.Data.SqlClient

Namespace ESPIRIT.MELRETIX
Partial Public Class CLS_DECLARACION

    ''' <summary>
    ''' Returns the rows the procedure selects for one year. SqlDataAdapter.Fill leaves an already
    ''' open connection open, which is why Finally closes it explicitly.
    ''' </summary>
    Public Shared Function GetTrabajadoresAcumulados(ByVal anio As Integer) As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            ' The timeout is in seconds, so 30000 allows a call to run for about 8.3 hours before
            ' it is cancelled.
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_GetTrabajadoresAcumulados_"
            ' Add(String, Object) infers the SQL type from the value, so an Integer year is sent
            ' as int. Parameter names must match the procedure's declared names exactly.
            sql_cm.Parameters.Add("@ANIO", anio)

            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            ' Finally runs after this Return is evaluated and before the caller resumes.
            Return registros

        Catch ex As Exception
            ' Nothing is returned after this message, so the function yields Nothing and callers
            ' must test for it before using the table.
            MessageBox.Show("CLS_DECLARACION.GetTrabajadoresAcumulados : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same read as GetTrabajadoresAcumulados, narrowed by a company key.
    ''' </summary>
    Public Shared Function GetTrabajadoresAcumuladosEmp(ByVal anio As Integer, ByVal CveEmpresa As String) As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_GetTrabajadoresAcumuladosEmp_"
            sql_cm.Parameters.Add("@ANIO", anio)
            ' Trimming sends " 001 " as "001". A Nothing key makes Trim throw
            ' NullReferenceException before the procedure runs, and the catch below reports it.
            sql_cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.GetTrabajadoresAcumuladosEmp : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the list of exercises without any filter, using the same open, fill and close sequence
    ''' as above.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumulados() As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumulados_"
            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.GetEjerciciosAcumulados : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The procedure name ends in Empresa_, unlike the method name, so searches for the procedure
    ''' by method name will miss it.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmp(ByVal CveEmpresa As String) As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_"
            ' The key is trimmed here as in GetTrabajadoresAcumuladosEmp, so both company-filtered
            ' reads receive the same form of the key.
            sql_cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.GetEjerciciosAcumuladosEmp : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the fixed company data for one company key.
    ''' </summary>
    Public Shared Function GetDatosFijos(ByVal cveemp As String) As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_GetDatosFijos_"
            ' This procedure expects @CLAVE_EMPRESA, not the @CVEEMPRESA used by the accumulated
            ' reads. Renaming either one breaks the binding.
            sql_cm.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)
            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.GetDatosFijos : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the full row catalog with no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoDeclaracionRenglones() As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_GetCatalogoDeclaracionRenglones_"
            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.GetCatalogoDeclaracionRenglones : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Reads the full concept-configuration catalog with no parameters.
    ''' </summary>
    Public Shared Function GetCatalogoDeclaracionConfiguracion() As DataTable

        'variables
        Dim sql_cn As SqlConnection = Nothing
        ' These variables start as Nothing, so the IsNot Nothing checks in Finally see Nothing
        ' when construction fails early.
        Dim sql_cm As SqlCommand = Nothing
        Dim registros As New DataTable
        Dim da As SqlDataAdapter = Nothing

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_GetCatalogoDeclaracionConfiguracion_"
            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.GetCatalogoDeclaracionConfiguracion : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends all seven values to the update procedure through Fill rather than ExecuteNonQuery. The
    ''' returned table therefore holds whatever result set the procedure selects, and is empty if it
    ''' selects none.
    ''' </summary>
    Public Shared Function ActualizaDatosFijos(ByVal razon As String, ByVal rfc_rs As String, ByVal curp_rs As String, ByVal representante As String, ByVal rfc_rl As String, ByVal curp_rl As String, ByVal cveemp As String) As DataTable

        'variables
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand
        Dim registros As New DataTable
        Dim da As SqlDataAdapter

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_ActualizaDatosFijos_"
            ' Every argument is trimmed, so one Nothing argument stops the update before the
            ' procedure is called.
            sql_cm.Parameters.Add("@RAZON", razon.Trim)
            sql_cm.Parameters.Add("@RFC_RS", rfc_rs.Trim)
            sql_cm.Parameters.Add("@CURP_RS", curp_rs.Trim)
            sql_cm.Parameters.Add("@REPRESENTANTE", representante.Trim)
            sql_cm.Parameters.Add("@RFC_RL", rfc_rl.Trim)
            sql_cm.Parameters.Add("@CURP_RL", curp_rl.Trim)
            sql_cm.Parameters.Add("@CLAVE_EMPRESA", cveemp.Trim)
            da = New SqlDataAdapter(sql_cm)
            da.Fill(registros)

            Return registros

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.ActualizaDatosFijos : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            registros.Dispose()
            If da IsNot Nothing Then da.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Adds one catalog row through ExecuteNonQuery. The function declares no return type and has
    ''' no Return, so callers receive Nothing on success and on failure alike.
    ''' </summary>
    Public Shared Function InsertDeclaracionRenglon(ByVal Renglon As Integer, ByVal Descripcion As String)

        'variables
        Dim rowsaffected As Integer
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_InsertDeclaracionRenglon_"
            sql_cm.Parameters.Add("@renglon", Renglon)
            ' Unlike the fixed-data methods, the description is passed without trimming, so
            ' leading and trailing spaces reach the procedure.
            sql_cm.Parameters.Add("@descripcion", Descripcion)
            rowsaffected = sql_cm.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.InsertDeclaracionRenglon : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Links a concept key to a catalog row together with its gravado/exento flag, following the
    ''' same ExecuteNonQuery pattern as InsertDeclaracionRenglon.
    ''' </summary>
    Public Shared Function InsertDeclaracionConfiguracion(ByVal Renglon As Integer, ByVal ClaveConcepto As String, ByVal GravadoExento As String)

        'variables
        Dim rowsaffected As Integer
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_InsertDeclaracionConfiguracion_"
            sql_cm.Parameters.Add("@renglon", Renglon)
            sql_cm.Parameters.Add("@CLAVE_CONCEPTO", ClaveConcepto)
            ' ClaveConcepto and GravadoExento are sent untrimmed, exactly as the caller gives
            ' them.
            sql_cm.Parameters.Add("@gravado_exento", GravadoExento)
            rowsaffected = sql_cm.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.InsertDeclaracionConfiguracion : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes a catalog row by its id. Callers get Nothing back whether or not a row matched.
    ''' </summary>
    Public Shared Function DeleteDeclaracionRenglon(ByVal ID_Renglon As Integer)

        'variables
        Dim rowsaffected As Integer
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_DeleteDeclaracionRenglon_"
            sql_cm.Parameters.Add("@ID_RENGLON", ID_Renglon)
            rowsaffected = sql_cm.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.DeleteDeclaracionRenglon : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes a configuration entry by its id, with the same call pattern and result as
    ''' DeleteDeclaracionRenglon.
    ''' </summary>
    Public Shared Function DeleteDeclaracionConfiguracion(ByVal ID_Configuracion As Integer)

        'variables
        Dim rowsaffected As Integer
        Dim sql_cn As SqlConnection
        Dim sql_cm As SqlCommand

        'inicio del bloque funcional
        Try

            sql_cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            sql_cn.Open()

            sql_cm = New SqlCommand
            sql_cm.Connection = sql_cn
            sql_cm.CommandTimeout = 30000
            sql_cm.CommandType = CommandType.StoredProcedure
            sql_cm.CommandText = "sp_CLS_DECLARACION_DeleteDeclaracionConfiguracion_"
            sql_cm.Parameters.Add("@ID_CONFIGURACION", ID_Configuracion)
            rowsaffected = sql_cm.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_DECLARACION.DeleteDeclaracionConfiguracion : " + ex.Message)
        Finally
            sql_cn.Close()
            If sql_cm IsNot Nothing Then sql_cm.Dispose()
            sql_cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes the grid's header texts into row 1 of a new Excel sheet and its data rows below, then
    ''' shows Excel to the user. Column order and labels come from the grid's first table style, not
    ''' from the DataTable. The declared Integer result is never assigned, so callers always receive
    ''' 0.
    ''' </summary>
    Public Shared Function ExportaDataGridToExcel(ByVal Datos As DataGrid) As Integer

        'variables
        Dim ObjetoExcel As Object
        Dim renglon As DataRow
        ' Arrays declared with upper bound 200 hold indexes 0 to 200, which is 201 columns. A
        ' 202nd column style raises IndexOutOfRangeException, which the catch below reports.
        Dim arreglo(200) As String
        Dim arreglocampos(200) As String
        Dim valor As String
        Dim columna As DataColumn
        Dim iRenglon As Integer
        Dim iCaracter As Integer
        Dim iSubStr As Integer
        Dim iCampos As Integer
        Dim oDgc As DataGridTableStyle
        Dim column As DataGridColumnStyle

        'inicio del bloque funcional
        Try

            ' With no data source, the user is warned and the function exits before Excel is
            ' started.
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            iRenglon = 1
            iCaracter = 0

            iCampos = 0
            ' Only TableStyles(0) is read. With no table style, iCampos stays 0, so Excel opens
            ' with an empty sheet.
            If Datos.TableStyles.Count > 0 Then
                oDgc = Datos.TableStyles(0)
                For Each column In oDgc.GridColumnStyles
                    arreglo(iCampos) = column.HeaderText
                    ' MappingName is the DataTable column name that each data cell is read from
                    ' later.
                    arreglocampos(iCampos) = column.MappingName
                    iCampos = iCampos + 1
                Next
            End If

            ' Late-bound COM automation starts Excel and needs it installed. If creation fails,
            ' the error goes to the catch below.
            ObjetoExcel = CreateObject("Excel.Application")
            With ObjetoExcel
                ' One sheet per new workbook, then selecting it, makes the unqualified Cells calls
                ' on the Application write to that sheet.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' Excel cells are 1-based while the arrays are 0-based. With three styles, the
                ' headers land in cells (1,1), (1,2) and (1,3).
                For iCaracter = 0 To iCampos - 1
                    valor = arreglo(iCaracter)
                    .Cells(iRenglon, iCaracter + 1).Value = valor
                Next iCaracter
                iRenglon = iRenglon + 1
                ' DataSource must be a DataTable. A DataView or DataSet source throws
                ' InvalidCastException here. Data row k of the table goes to Excel row k+1, below
                ' the header row.
                For Each renglon In CType(Datos.DataSource, DataTable).Rows
                    iCaracter = 1
                    iSubStr = 0
                    For iCaracter = 0 To iCampos - 1
                        ' Each value is looked up by its trimmed mapping name. A style whose
                        ' MappingName matches no column throws ArgumentException and stops the
                        ' export partway.
                        .Cells(iRenglon, iCaracter + 1).Value = renglon(arreglocampos(iCaracter).Trim)
                    Next iCaracter
                    iRenglon = iRenglon + 1
                Next
                ' Excel is shown only after every cell has been written, so the user never sees
                ' the sheet while it is being filled.
                ObjetoExcel.Visible = True
            End With

        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " + ex.Message)
        Finally
            If ObjetoExcel IsNot Nothing Then
                ' This releases only this program's COM reference. The Excel instance and its
                ' workbook stay open for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ObjetoExcel)
            End If
        End Try

    End Function


End Class
End Namespace
