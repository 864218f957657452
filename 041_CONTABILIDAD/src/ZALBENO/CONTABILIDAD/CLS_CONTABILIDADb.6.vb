' Builds payroll accounting entries (pólizas) from SQL Server stored procedures and exports them
' in one of three forms: rows inserted into a dBASE table through Jet OLE DB, a fixed-layout ASCII
' text file, or a spreadsheet written by ExportaDataGridToExcelSAP. Each Genera routine picks a
' GetPoliza function by TipoPoliza. Each GetPoliza function opens its own SqlConnection from
' gCONFIG.SystemConnectionString, fills a DataTable and closes the connection before returning.
' Where filtering applies, rows are selected by their origen code, for example 'N' or 'NP', into a
' clone of the fetched table. Only that copy is written out.
Imports System.IO
Imports System.Text
Imports LORVAVEX.PROCNASA.Presentacion
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.Funciones
Imports System.Data.OleDb

Namespace ZALBENO.CONTABILIDAD

    Partial Public Class CLS_CONTABILIDADb

        ''' <summary>
        ''' Writes the chosen payroll rows into the dBASE table ENL_OK. It first resets that table
        ''' from the ENL_OK_00 file, then fetches, filters and inserts the rows one at a time.
        ''' Failures are reported in a message box and are not rethrown to the caller.
        ''' </summary>
        Private Sub GeneraPolizaPeldador(ByVal TipoPoliza As MOD_GENERAL.PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, ByVal Monto As Double, ByVal CveEmpresa As String)
            Dim dtPoliza As DataTable
            Dim dtNueva As DataTable
            Try

                ' The Jet dBASE provider treats Data Source as a folder and each .dbf file in it
                ' as a table. So rutaDBF must be that folder, and it is joined directly to file
                ' names below.
                Dim rutaDBF As String = mod_path_(FileName)
                Dim nombreTabla1 As String = "ENL_OK"
                Dim nombreTabla0 As String = "ENL_OK_00"
                Dim sConn As String = _
                            "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                            "Data Source=" & rutaDBF & ";" & _
                            "Extended Properties=dBASE IV;" & _
                            "User ID=Admin;" & _
                            "Password=;"
                ' Leaving through Exit Sub or an exception disposes the connection before the
                ' outer Finally runs.
                Using sqlConn As New OleDbConnection(sConn)
                sqlConn.Open()

                ' ENL_OK.dbf is overwritten with the contents of ENL_OK_00.dbf. Each run therefore
                ' starts from that file's rows rather than adding to the previous export.
                If File.Exists(rutaDBF & nombreTabla0 & ".dbf") Then
                    Try
                        System.IO.File.Copy(rutaDBF & nombreTabla0 & ".dbf", rutaDBF & "\" & nombreTabla1 & ".dbf", True)
                    Catch ex As Exception
                        System.Windows.Forms.MessageBox.Show("El archivo (" & rutaDBF & nombreTabla1 & ".dbf" & ") se encuetra ocupado.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                        ' On this early exit nothing has been fetched yet, so the Finally blocks
                        ' see dtPoliza and dtNueva as Nothing and skip them.
                        Exit Sub
                    End Try
                Else
                    System.Windows.Forms.MessageBox.Show("El archivo (" & rutaDBF & nombreTabla0 & ".dbf" & ") se encuetra ocupado o no existe.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                Dim FiltroNomina As String
                Dim FiltroProvisiones As String

                ' There is no Case Else. Any other TipoPoliza leaves dtPoliza as Nothing, so the
                ' Clone below throws and the outer Catch shows the error.
                Select Case TipoPoliza
                    Case MOD_GENERAL.PolizaContableType.vbNominaActual
                        dtPoliza = GetPolizaNominaPeldador(ClavePeriodo, FechaInicio, FechaFin)
                        FiltroNomina = "origen='N'"
                        FiltroProvisiones = "origen='NP'"
                    Case MOD_GENERAL.PolizaContableType.vbFiniquito
                        dtPoliza = GetPolizaFiniquitosPeldador(ClavePeriodo, FechaInicio, FechaFin, filtroSucursal)
                        FiltroNomina = "origen='F'"
                        FiltroProvisiones = "origen='FP'"
                    Case MOD_GENERAL.PolizaContableType.vbSindicalizados
                        ' The sindicalizados query does not use ClavePeriodo or FechaInicio; it is
                        ' driven by Monto, the branch filter and FechaFin.
                        dtPoliza = GetPolizaSindicalizadosPeldador(Monto, filtroSucursal, FechaFin)
                        FiltroNomina = "origen='S'"
                        FiltroProvisiones = "origen='SP'"
                End Select

                ' PASO EL RESULTADO A UNA TABLA TEMPORAL
                dtNueva = dtPoliza.Clone()

                ' VERIFICACION DE LOS ARREGLOS DE LA DTABLE
                Dim drPoliza As DataRow
                ' Only one set is imported. Provisions are used only when WithNomina is False, and
                ' when both flags are False the payroll rows are still used.
                ' GeneraPolizaObberenVallarta can import both sets.
                If WithNomina Then
                    ' DataTable.Select applies the origen filter expression, and ImportRow copies
                    ' each match into the clone, which has the same columns.
                    For Each drPoliza In dtPoliza.Select(FiltroNomina)
                        dtNueva.ImportRow(drPoliza)
                    Next
                ElseIf WithProvisiones Then
                    For Each drPoliza In dtPoliza.Select(FiltroProvisiones)
                        dtNueva.ImportRow(drPoliza)
                    Next
                Else
                    For Each drPoliza In dtPoliza.Select(FiltroNomina)
                        dtNueva.ImportRow(drPoliza)
                    Next
                End If

                ' One command object is reused for every row; only its text and parameters are
                ' reset inside the loop.
                Using oCmd As New OleDbCommand
                oCmd.Connection = sqlConn
                oCmd.CommandType = CommandType.Text

                Dim sqlSelect As String
                Dim dFecha As Date

                For Each drPoliza In dtNueva.Rows
                    dFecha = drPoliza("fecha")

                    ' OLE DB ignores parameter names and binds the ? placeholders by position. The
                    ' AddWithValue calls below must stay in the same order as this column list.
                    sqlSelect = "INSERT INTO " & nombreTabla1 & "(fecha,cuenta,cargos,creditos,depto,origen,referc) VALUES(?,?,?,?,?,?,?)"
                    oCmd.CommandText = sqlSelect
                    ' Without Clear, each row would append seven more parameters to the previous
                    ' row's set.
                    oCmd.Parameters.Clear()
                    oCmd.Parameters.AddWithValue("@fecha", drPoliza("fecha"))
                    oCmd.Parameters.AddWithValue("@cuenta", drPoliza("cuenta").ToString())
                    ' Source and target column names differ: cargo goes to cargos and credito goes
                    ' to creditos.
                    oCmd.Parameters.AddWithValue("@cargos", drPoliza("cargo"))
                    oCmd.Parameters.AddWithValue("@creditos", drPoliza("credito"))
                    ' CLAVE_CENTRO is written to depto as text.
                    oCmd.Parameters.AddWithValue("@depto", drPoliza("CLAVE_CENTRO").ToString())
                    ' The target origen column receives the source diario value, not the source
                    ' origen code used for filtering.
                    oCmd.Parameters.AddWithValue("@origen", drPoliza("diario").ToString())
                    oCmd.Parameters.AddWithValue("@referc", drPoliza("descripcion").ToString())
                    ' Each row is a separate insert. If one fails, the rows already inserted stay
                    ' in ENL_OK.dbf and the rest are skipped.
                    oCmd.ExecuteNonQuery()
                Next
                End Using
                End Using

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaPeldador : " & ex.Message)
            Finally
                ' Both tables are disposed whether the export finished, exited early or failed.
                If dtPoliza IsNot Nothing Then dtPoliza.Dispose()
                If dtNueva IsNot Nothing Then dtNueva.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Runs the payroll stored procedure for a period and date range and returns its result set
        ''' as a DataTable. On any error it shows a message box, and the function ends without a
        ''' Return, yielding Nothing.
        ''' </summary>
        Private Function GetPolizaNominaPeldador(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As System.Data.DataTable
            Dim dt As New System.Data.DataTable
            Dim sqlCnn As SqlConnection
            Dim sqlCmd As SqlCommand
            Dim sqlDA As SqlDataAdapter

            Try

                'objetos para conexión
                sqlCnn = New SqlConnection(gCONFIG.SystemConnectionString)

                'Abrir la conexión
                sqlCnn.Open()

                ' CommandTimeout is in seconds, so 30000 allows a long-running procedure more than
                ' eight hours.
                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCnn


                'Definición del commando
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaPeldador_"

                ' The Add(name, value) overload infers each SQL type from the .NET value: a String
                ' for the period key and Date values for the range.
                sqlCmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                sqlCmd.Parameters.Add("@fecha_i", FechaInicial)
                sqlCmd.Parameters.Add("@fecha_f", FechaFinal)

                sqlDA = New SqlDataAdapter(sqlCmd)
                ' Fill runs the procedure on the already open connection and loads every returned
                ' row into dt.
                sqlDA.Fill(dt)
                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaPeldador : " & ex.Message)
            Finally
                ' The connection is closed and disposed on both the success and the failure path.
                If sqlCnn IsNot Nothing Then sqlCnn.Close()
                If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
                dt.Dispose()
                If sqlDA IsNot Nothing Then sqlDA.Dispose()
                If sqlCnn IsNot Nothing Then sqlCnn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Runs the settlement (finiquitos) procedure for a date range and a branch filter. If the
        ''' query fails it shows the error and returns Nothing.
        ''' </summary>
        Private Function GetPolizaFiniquitosPeldador(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal filtroSucursal As String) As System.Data.DataTable
            Dim dt As New System.Data.DataTable
            Dim sqlCnn As SqlConnection
            Dim sqlCmd As SqlCommand
            Dim sqlDA As SqlDataAdapter

            Try

                'objetos para conexión
                sqlCnn = New SqlConnection(gCONFIG.SystemConnectionString)

                'Abrir la conexión
                sqlCnn.Open()

                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCnn

                'Definición del commando
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosPeldador_"
                ' @TIPO_NOMINA and @CLAVE_PERIODO are always sent as empty strings; the
                ' ClavePeriodo argument is not forwarded.
                sqlCmd.Parameters.Add("@TIPO_NOMINA", "")
                sqlCmd.Parameters.Add("@CLAVE_PERIODO", "")
                sqlCmd.Parameters.Add("@fecha_i", FechaInicial)
                sqlCmd.Parameters.Add("@fecha_f", FechaFinal)
                ' filtroSucursal is passed through as received, with no trimming.
                sqlCmd.Parameters.Add("@Sucursal", filtroSucursal)

                sqlDA = New SqlDataAdapter(sqlCmd)
                sqlDA.Fill(dt)
                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosPeldador : " & ex.Message)
            Finally
                If sqlCnn IsNot Nothing Then sqlCnn.Close()
                If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
                dt.Dispose()
                If sqlDA IsNot Nothing Then sqlDA.Dispose()
                If sqlCnn IsNot Nothing Then sqlCnn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Runs the unionized-staff (sindicalizados) procedure with an amount, a branch filter and
        ''' one cut-off date. If the query fails it shows the error and returns Nothing.
        ''' </summary>
        Private Function GetPolizaSindicalizadosPeldador(ByVal MONTO As Double, ByVal filtroSucursal As String, ByVal FechaFin As Date) As System.Data.DataTable
            Dim dt As New System.Data.DataTable
            Dim sqlCnn As SqlConnection
            Dim sqlCmd As SqlCommand
            Dim sqlDA As SqlDataAdapter

            Try

                'objetos para conexión
                sqlCnn = New SqlConnection(gCONFIG.SystemConnectionString)

                'Abrir la conexión
                sqlCnn.Open()

                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCnn

                'Definición del commando
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaSindicalizadosPeldador_"
                sqlCmd.Parameters.Add("@Monto", MONTO)
                sqlCmd.Parameters.Add("@Sucursal", filtroSucursal)
                ' Only the end date of the period reaches the procedure, as @fecha.
                sqlCmd.Parameters.Add("@fecha", FechaFin)

                sqlDA = New SqlDataAdapter(sqlCmd)
                sqlDA.Fill(dt)
                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaSindicalizadosPeldador : " & ex.Message)
            Finally
                If sqlCnn IsNot Nothing Then sqlCnn.Close()
                If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
                dt.Dispose()
                If sqlDA IsNot Nothing Then sqlDA.Dispose()
                If sqlCnn IsNot Nothing Then sqlCnn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Writes the chosen payroll rows to nomina.txt as fixed-layout ASCII lines. Unlike the
        ''' dBASE export, it can include both the nómina and the provision rows when both flags are
        ''' set. Rows whose cargo and credito are both zero are left out.
        ''' </summary>
        Private Sub GeneraPolizaObberenVallarta(ByVal TipoPoliza As MOD_GENERAL.PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal CveEmpresa As String)
            Dim dtPoliza As DataTable
            Dim dtNueva As DataTable
            Dim sw As StreamWriter
            Try
                Dim rutaDBF As String = mod_path_(FileName)
                ' nomina.txt is placed in the same folder that mod_path_ returns for FileName.
                Dim NOMBRE_TMP As String = rutaDBF & "nomina.txt"
                ' FileMode.Create truncates any existing nomina.txt, so each run replaces the
                ' previous file.
                Dim fs As New FileStream(NOMBRE_TMP, FileMode.Create)
                ' With ASCII encoding, any non-ASCII character, such as an accented letter in a
                ' description, is written as '?'.
                sw = New StreamWriter(fs, Encoding.ASCII)
                Dim FiltroNomina As String
                Dim FiltroProvisiones As String
                Dim vLinea As String = ""

                ' Only nómina and finiquito are handled here. Any other TipoPoliza leaves dtPoliza
                ' as Nothing, so the Clone below throws and the Catch reports it.
                Select Case TipoPoliza
                    Case MOD_GENERAL.PolizaContableType.vbNominaActual
                        ' Rows are fetched through GetPolizaNominaBrisavanCancun and
                        ' GetPolizaFiniquitosBrisavanCancun, not through the ObberenVallarta
                        ' functions in this class.
                        dtPoliza = GetPolizaNominaBrisavanCancun(ClavePeriodo, FechaInicio, FechaFin)
                        FiltroNomina = "origen='N'"
                        FiltroProvisiones = "origen='NP'"
                    Case MOD_GENERAL.PolizaContableType.vbFiniquito
                        dtPoliza = GetPolizaFiniquitosBrisavanCancun(ClavePeriodo, FechaInicio, FechaFin)
                        FiltroNomina = "origen='F'"
                        FiltroProvisiones = "origen='FP'"
                End Select

                ' PASO EL RESULTADO A UNA TABLA TEMPORAL
                dtNueva = dtPoliza.Clone()

                ' VERIFICACION DE LOS ARREGLOS DE LA DTABLE
                Dim drPoliza As DataRow
                ' These two checks are independent. With both flags set, nómina rows come first
                ' and provision rows follow; with neither set, the file is created empty.
                If WithNomina Then
                    For Each drPoliza In dtPoliza.Select(FiltroNomina)
                        dtNueva.ImportRow(drPoliza)
                    Next
                End If
                If WithProvisiones Then
                    For Each drPoliza In dtPoliza.Select(FiltroProvisiones)
                        dtNueva.ImportRow(drPoliza)
                    Next
                End If

                For Each drPoliza In dtNueva.Rows
                    vLinea = ""
                    ' Nulls are replaced with defaults: a missing date becomes today, and missing
                    ' amounts become 0. Below, a missing diario becomes "N".
                    Dim fecha As Date = IIf(Not IsDBNull(drPoliza("fecha")), drPoliza("fecha"), Date.Now.Date)
                    Dim cuenta As String = IIf(Not IsDBNull(drPoliza("cuenta")), drPoliza("cuenta"), "")
                    Dim cargo As Double = IIf(Not IsDBNull(drPoliza("cargo")), drPoliza("cargo"), 0)
                    Dim credito As Double = IIf(Not IsDBNull(drPoliza("credito")), drPoliza("credito"), 0)
                    Dim sociedad As String = IIf(Not IsDBNull(drPoliza("CLAVE_CENTRO")), drPoliza("CLAVE_CENTRO"), "")
                    Dim diario As String = IIf(Not IsDBNull(drPoliza("diario")), drPoliza("diario"), "N")
                    Dim descripcion As String = IIf(Not IsDBNull(drPoliza("descripcion")), drPoliza("descripcion"), "")
                    ' The date is written as yyyyMMdd, so 5 March 2024 becomes 20240305.
                    vLinea &= Format(fecha, "yyyyMMdd")
                    ' The account is passed to FillStringRigth with width 8, and the prefix tests
                    ' below read the same raw cuenta value.
                    vLinea &= FillStringRigth(cuenta, " "c, 8)
                    ' Accounts matching one of these prefixes get their cargo sign flipped and
                    ' their sociedad blanked, with exceptions. Example: for cuenta 232100, cargo
                    ' 500 becomes -500 and sociedad becomes empty. For 114201, cargo is negated
                    ' but sociedad is kept. For 232547, cargo stays positive but sociedad is
                    ' blanked.
                    If Mid(cuenta, 1, 3) = "232" Or Mid(cuenta, 1, 6) = "036042" Or Mid(cuenta, 1, 6) = "114201" Or Mid(cuenta, 1, 6) = "234013" Then
                        ' The three 232 sub-accounts listed here keep their original cargo sign.
                        If Not (Mid(cuenta, 1, 6) = "232547" Or Mid(cuenta, 1, 6) = "232524" Or Mid(cuenta, 1, 6) = "232521") Then cargo *= -1
                        ' Only the 036042 and 114201 prefixes keep their sociedad; the other
                        ' matched accounts get an empty one.
                        If Not (Mid(cuenta, 1, 6) = "036042" Or Mid(cuenta, 1, 6) = "114201") Then sociedad = ""
                    End If
                    ' A nonzero cargo is formatted with two decimals, so -500 becomes "-500.00"
                    ' and 1234.5 becomes "1234.50". A zero cargo yields an empty string passed at
                    ' width 15.
                    vLinea &= FillStringLeft(IIf(cargo <> 0, Format(cargo, "#######0.00"), ""), " "c, 15)
                    ' Unlike cargo, a zero credito is written as "0.00" instead of being left
                    ' empty.
                    vLinea &= FillStringLeft(IIf(credito <> 0, Format(credito, "#######0.00"), "0.00"), " "c, 15)
                    ' sociedad, which is CLAVE_CENTRO or empty after the prefix rules above, goes
                    ' into a 4-wide field.
                    vLinea &= FillStringRigth(sociedad, " "c, 4)
                    vLinea &= diario
                    ' The constant fields sit between diario and the description: a 5-wide blank,
                    ' a literal "0" and a 7-wide blank.
                    vLinea &= FillStringRigth("", " "c, 5)
                    vLinea &= "0"
                    vLinea &= FillStringRigth("", " "c, 7)
                    vLinea &= " " & descripcion.Trim
                    ' A line is written only when an amount is nonzero. The sign flip above cannot
                    ' change that, because negating keeps zero as zero.
                    If (cargo <> 0 Or credito <> 0) Then sw.WriteLine(vLinea)
                Next
                ' The writer is closed here so the file is complete on success. Calling Close
                ' again in Finally has no further effect.
                sw.Close()
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaObberenVallarta : " & ex.Message)
            Finally
                If sw IsNot Nothing Then sw.Close()
                If dtPoliza IsNot Nothing Then dtPoliza.Dispose()
                If dtNueva IsNot Nothing Then dtNueva.Dispose()
            End Try
        End Sub

        Private Function GetPolizaNominaObberenVallarta(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As System.Data.DataTable
            Dim dt As New System.Data.DataTable
            Dim sqlCnn As SqlConnection
            Dim sqlCmd As SqlCommand
            Dim sqlDA As SqlDataAdapter

            Try

                'objetos para conexión
                sqlCnn = New SqlConnection(gCONFIG.SystemConnectionString)

                'Abrir la conexión
                sqlCnn.Open()

                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCnn


                'Definición del commando
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaPaladiumVta_"
                sqlCmd.Parameters.Add("@TIPO_NOMINA", "2")
                sqlCmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                sqlCmd.Parameters.Add("@fecha_i", FechaInicial)
                sqlCmd.Parameters.Add("@fecha_f", FechaFinal)

                sqlDA = New SqlDataAdapter(sqlCmd)
                sqlDA.Fill(dt)
                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaObberenVallarta : " & ex.Message)
            Finally
                If sqlCnn IsNot Nothing Then sqlCnn.Close()
                If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
                dt.Dispose()
                If sqlDA IsNot Nothing Then sqlDA.Dispose()
                If sqlCnn IsNot Nothing Then sqlCnn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Runs the PaladiumVta settlement procedure for a date range only. If the query fails it
        ''' shows the error and returns Nothing.
        ''' </summary>
        Private Function GetPolizaFiniquitosObberenVallarta(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As System.Data.DataTable
            Dim dt As New System.Data.DataTable
            Dim sqlCnn As SqlConnection
            Dim sqlCmd As SqlCommand
            Dim sqlDA As SqlDataAdapter

            Try

                'objetos para conexión
                sqlCnn = New SqlConnection(gCONFIG.SystemConnectionString)

                'Abrir la conexión
                sqlCnn.Open()

                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCnn

                'Definición del commando
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosPaladiumVta_"
                ' As in the Peldador settlement query, the type and period parameters are sent as
                ' empty strings, and ClavePeriodo is not used.
                sqlCmd.Parameters.Add("@TIPO_NOMINA", "")
                sqlCmd.Parameters.Add("@CLAVE_PERIODO", "")
                sqlCmd.Parameters.Add("@fecha_i", FechaInicial)
                sqlCmd.Parameters.Add("@fecha_f", FechaFinal)

                sqlDA = New SqlDataAdapter(sqlCmd)
                sqlDA.Fill(dt)
                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosObberenVallarta : " & ex.Message)
            Finally
                If sqlCnn IsNot Nothing Then sqlCnn.Close()
                If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
                dt.Dispose()
                If sqlDA IsNot Nothing Then sqlDA.Dispose()
                If sqlCnn IsNot Nothing Then sqlCnn.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Fetches the SAP-layout payroll rows for a company, payroll type, period and branch, then
        ''' hands them to ExportaDataGridToExcelSAP along with an ordered list of column names. No
        ''' origen filtering happens here; the stored procedure decides which rows come back.
        ''' </summary>
        Private Sub GeneraPolizaOccidental_SAP(ByVal TipoPoliza As MOD_GENERAL.PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, ByVal Comision As Double, ByVal Inactivos As String, ByVal CveEmpresa As String, ByVal CveTipoNomina As String)
            Dim dt As DataTable
            ' The array declares 18 entries, indexes 0 through 17, and ExportaDataGridToExcelSAP
            ' receives the names in this order.
            Dim exportar(17) As String
            exportar(0) = "FECHA_CONTABLE"
            exportar(1) = "REFERENCIA"
            exportar(2) = "YNUDOE"
            exportar(3) = "YTIMOV"
            exportar(4) = "CUENTA"
            exportar(5) = "YCODIV"
            exportar(6) = "DESCRIPCION"
            exportar(7) = "DEBE"
            exportar(8) = "HABER"
            exportar(9) = "DEPARTAMENTO"
            exportar(10) = "YPROGR"
            exportar(11) = "YFECHE"
            exportar(12) = "YTICOM"
            exportar(13) = "YCONTR"
            exportar(14) = "YFECHEV"
            exportar(15) = "TIMPDL"
            exportar(16) = "YTIDOC"
            exportar(17) = "SOCIEDAD"
            Dim dg As New DataGrid
            Dim dgtb As New DataGridTableStyle
            dg.TableStyles.Add(dgtb)
            Try
                ' CveEmpresa and CveTipoNomina are trimmed before the call. A Nothing value for
                ' either, or for filtroSucursal, raises an exception that the Catch below reports.
                dt = GetPolizaNominaOccidental_SAP(ClavePeriodo, FechaInicio, FechaFin, CveEmpresa.Trim, CveTipoNomina.Trim, TipoPoliza, filtroSucursal)
                dg.DataSource = dt
                ' If the fetch failed, dt is Nothing at this point and is passed on as is.
                ExportaDataGridToExcelSAP(dt, exportar)
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaOccidental_SAP : " & ex.Message)
            Finally
                ' The table is disposed after the export, whether or not it succeeded.
                If dt IsNot Nothing Then dt.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Runs the SAP payroll procedure and returns its rows. TipoPol arrives as the Integer
        ''' value of the póliza type enum. If the query fails it shows the error and returns
        ''' Nothing.
        ''' </summary>
        Private Function GetPolizaNominaOccidental_SAP(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal CveEmpresa As String, ByVal CveTipoNomina As String, ByVal TipoPol As Integer, ByVal FiltroSucursal As String) As System.Data.DataTable
            Dim dt As New System.Data.DataTable
            Dim sqlCnn As SqlConnection
            Dim sqlCmd As SqlCommand
            Dim sqlDA As SqlDataAdapter

            Try

                'objetos para conexión
                sqlCnn = New SqlConnection(gCONFIG.SystemConnectionString)

                'Abrir la conexión
                sqlCnn.Open()

                sqlCmd = New SqlCommand
                sqlCmd.Connection = sqlCnn

                'Definición del commando
                sqlCmd.CommandTimeout = 30000
                sqlCmd.CommandType = CommandType.StoredProcedure
                sqlCmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaOccidental_SAP_"
                ' @TIPO_POLIZA receives the numeric enum value, so the procedure must use the same
                ' numbering as MOD_GENERAL.PolizaContableType.
                sqlCmd.Parameters.Add("@TIPO_POLIZA", TipoPol)
                sqlCmd.Parameters.Add("@CLAVE_TIPONOMINA", CveTipoNomina.Trim)
                sqlCmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                sqlCmd.Parameters.Add("@fecha_i", FechaInicial)
                sqlCmd.Parameters.Add("@fecha_f", FechaFinal)
                sqlCmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                ' Company, payroll type and branch filter are all trimmed, so trailing spaces from
                ' fixed-width keys do not reach the procedure.
                sqlCmd.Parameters.Add("@FILTROSUCURSAL", FiltroSucursal.Trim)

                sqlDA = New SqlDataAdapter(sqlCmd)
                sqlDA.Fill(dt)
                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaOccidental_SAP : " & ex.Message)
            Finally
                If sqlCnn IsNot Nothing Then sqlCnn.Close()
                If sqlCmd IsNot Nothing Then sqlCmd.Dispose()
                dt.Dispose()
                If sqlDA IsNot Nothing Then sqlDA.Dispose()
                If sqlCnn IsNot Nothing Then sqlCnn.Dispose()
            End Try
        End Function

    End Class

End Namespace
