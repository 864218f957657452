' Generates payroll accounting entries (pólizas). GeneraPolizaContable picks a generator from the
' configured form key and hands on the caller's period, dates, target file and filters. The
' standard and settlement generators work the same way: they copy the dBASE template ENL_OK_00.dbf
' over ENL_OK.dbf in the target folder, read movement rows from a SQL Server stored procedure, and
' insert each row into ENL_OK through Jet OLE DB. The IXBEFEN generator instead writes the
' movements to an Excel or text file. All SQL access uses the global system connection string, and
' the template copy must succeed before any row is inserted.
Imports System.IO
Imports System.Data.SqlClient
Imports System.String
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Namespace ZALBENO.CONTABILIDAD
    Partial Public Class CLS_CONTABILIDADb
        ''' <summary>
        ''' Entry point for generating a póliza. Each generator gets only the arguments it takes:
        ''' Monto goes only to the PELDADOR and IXRALIO generators, PolInterface only to IXBEFEN,
        ''' and CveTipoNomina only to the generators declared with it. CveEmpresa is trimmed for
        ''' every generator.
        ''' </summary>
        Public Sub GeneraPolizaContable(ByVal TipoPoliza As PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, ByVal Monto As Double, ByVal PorcComision As Double, ByVal Inactivos As String, ByVal CveEmpresa As String, ByVal CveTipoNomina As String, ByVal PolInterface As Integer)
            ' The key is trimmed first, so a padded configuration value still matches its Case.
            ' Any key not listed falls through to GeneraPolizaEstandar.
            Select Case gPARAMS02.ClaveFormulario.Trim
                Case "BRISAVAN"

                    Call GeneraPolizaBrisavanCancun(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, CveEmpresa.Trim)
                    ' The confirmation follows the call whatever happened inside it. Generators
                    ' that catch their own exceptions, such as GeneraPolizaEstandar, return
                    ' normally after their own error message, so this message still appears
                    ' afterwards.
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "DALVOBEX"
                    Call GeneraPolizaDALVOBEX(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "LORVEZA"
                    Call GeneraPolizaObberenVallarta(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "GARDAZO"
                    ' GARDAZO also takes the branch filter, the commission percentage and the
                    ' inactive flag, which the generators above do not receive.
                    Call GeneraPolizaGardazo(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, PorcComision, Inactivos, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "RALMEDOR"
                    Call GeneraPolizaRalmedor(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' GARDARIO and SYVILIA reuse the Ralmedor generator, so a change there affects
                ' all three keys.
                Case "GARDARIO"
                    Call GeneraPolizaRalmedor(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "SYVILIA"
                    Call GeneraPolizaRalmedor(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "DELPHI"
                    ' DELPHI gets the branch filter but no commission or inactive arguments.
                    Call GeneraPolizaNorberex(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "PELDADOR"
                    Call GeneraPolizaPeldador(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, Monto, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "MELRIVAN"
                    Call GeneraPolizaMELRIVAN(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "ZENRANOR"
                    ' ZENRANOR runs only for interface 2. For any other value nothing is
                    ' generated, and this branch never shows a message.
                    If PolInterface = 2 Then
                        Call GeneraPolizaZenraNorCALVILIA(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, PorcComision, Inactivos, CveEmpresa.Trim, CveTipoNomina.Trim)
                    End If

                Case "RSA"
                    Call GeneraPolizaRSA(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, PorcComision, Inactivos, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Case "IXBEFEN"
                    ' IXBEFEN accepts interface 2 (Excel) or 3 (text). The generator reports its
                    ' own result.
                    If PolInterface = 2 Or PolInterface = 3 Then
                        Call GeneraPolizaIxbeFenCALVILIA(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, PorcComision, Inactivos, CveEmpresa.Trim, CveTipoNomina.Trim, PolInterface)

                    End If

                Case "IXRALIO"
                    Call GeneraPolizaIxraLio(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, Monto, CveEmpresa.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' One SAP-style generator serves all seven keys in this Case, so a change to it
                ' affects every one of them.
                Case "BRAREMEX", "ALLE", "VELNENEX", "MELVIZO", "LORVADEX",
                    "GFX", "ROYAL"
                    Call GeneraPolizaOccidental_SAP(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, PorcComision, Inactivos, CveEmpresa.Trim, CveTipoNomina.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)


                Case "VELNOTRO"
                    ' Unlike most branches, VELNOTRO shows no confirmation after the call returns.
                    Call GeneraPolizaVelnotro(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, PorcComision, Inactivos, CveEmpresa.Trim, CveTipoNomina.Trim)

                Case Else

                    ' The default path also runs for an empty or unrecognised ClaveFormulario.
                    Call GeneraPolizaEstandar(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, FileName, WithNomina, WithProvisiones, filtroSucursal, PorcComision, Inactivos, CveEmpresa.Trim, CveTipoNomina.Trim)
                    MessageBox.Show("Póliza ha sido generada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Select
        End Sub
        ''' <summary>
        ''' Runs the current-payroll stored procedure for one period and date range and returns its
        ''' rows in a table named "detalle". On an exception it shows the error and returns Nothing,
        ''' so callers must check for Nothing.
        ''' </summary>
        Public Function GetDetallePolizaNomina(ByVal ClavePeriodo As String, ByVal FechaInicial As DateTime, ByVal FechaFinal As DateTime) As DataTable
            Dim dt As New DataTable("detalle")
            Dim cn As SqlClient.SqlConnection
            Dim cmd As SqlClient.SqlCommand
            Dim da As SqlClient.SqlDataAdapter
            Try
                cn = New SqlClient.SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
                cn.Open()
                cmd = New SqlClient.SqlCommand
                cmd.Connection = cn
                ' CommandTimeout is in seconds; 30000 lets long payroll queries run for more than
                ' eight hours before they time out.
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaActual_"
                ' This Add(name, value) overload sets the value directly and leaves the SQL type
                ' to be inferred from the .NET value.
                cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                cmd.Parameters.Add("@fecha_i", FechaInicial)
                cmd.Parameters.Add("@fecha_f", FechaFinal)
                da = New SqlClient.SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetDetallePolizaNomina : " & ex.Message)
            Finally
                cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                ' The table is disposed in Finally after the Return value has been captured. The
                ' caller still receives the filled table and reads its rows.
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                cn.Dispose()
            End Try
        End Function

        '----------------------------------------------------------------------------------------------------- 
        '-----------------------------------------------------------------------------------------------------
        Public Sub GeneraPolizaEstandar(ByVal TipoPoliza As PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, ByVal Comision As Double, ByVal Inactivos As String, ByVal CveEmpresa As String, ByVal CveTipoNomina As String)
            ' Standard generator. It resets ENL_OK.dbf from its template, reads the standard
            ' payroll movements and inserts them one by one. It then stamps the payment date on
            ' every row that has a positive refern.
            Dim CON1 As String
            Dim auxiliar As String, path As String, pathFileTmp As String, connStr As String
            Dim cn As OleDbConnection
            Dim cmd As OleDbCommand
            Dim dt As New DataTable
            Dim dr As DataRow
            ' Holds the fecha of the last row inserted, which becomes the payment date. With an
            ' empty result it keeps its default Date value.
            Dim fecha_pago As Date
            Dim cn_ As SqlConnection
            Dim cmd_ As SqlCommand
            Dim da As SqlDataAdapter

            Try

                ' FileName is resolved to a folder through mod_path_. The existence check below
                ' appends "ENL_OK_00.dbf" with no separator, while the copy adds "\", so the
                ' folder string returned here is used both ways.
                path = LORVAVEX.PROCNASA.Funciones.mod_path_(FileName)
                auxiliar = "ENL_OK"
                pathFileTmp = "ENL_OK_00"

                ' With the dBASE IV provider, Data Source is a folder and each .dbf file in it is
                ' a table. That is why ENL_OK can be named directly in the SQL below.
                connStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";" & "Extended Properties=dBASE IV;User ID=Admin;Password=;"
                cn = New OleDbConnection(connStr)
                cn.Open()

                If File.Exists(path & pathFileTmp & ".dbf") Then
                    Try
                        ' Overwriting ENL_OK.dbf with the template gives every run a fresh table.
                        ' Without this step, rows from earlier runs would remain alongside the new
                        ' ones.
                        System.IO.File.Copy(path & pathFileTmp & ".dbf", path & "\" & auxiliar & ".dbf", True)
                    Catch ex As Exception
                        MessageBox.Show("El archivo (" & path & auxiliar & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Exit Sub still runs Finally, which closes the already open OLE DB
                        ' connection.
                        Exit Sub
                    End Try
                Else
                    MessageBox.Show("El archivo (" & path & pathFileTmp & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If


                ' If the query fails, this returns Nothing. dt.Rows below then throws, and the
                ' outer Catch reports the error.
                dt = GetPolizaNominaEstandar(ClavePeriodo, FechaInicio, FechaFin, CveEmpresa.Trim, CveTipoNomina.Trim)

                cmd = New OleDbCommand
                cmd.Connection = cn
                cmd.CommandType = CommandType.Text

                For Each dr In dt.Rows()
                    fecha_pago = dr.Item("fecha")
                    ' Jet OLE DB binds ? placeholders by position, not by name, so the Add calls
                    ' must keep this column order. Source columns map as cargo→cargos,
                    ' credito→creditos, CLAVE_CENTRO→depto, diario→origen, descripcion→referc and
                    ' referencia_n→refern.
                    CON1 = "INSERT INTO " & auxiliar & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) " & _
                            "VALUES(?,?,?,?,?,?,?,?)"
                    cmd.CommandText = CON1
                    cmd.Parameters.Clear()
                    ' The date is typed explicitly as OleDbType.Date. The remaining values take
                    ' whatever type AddWithValue infers from each cell.
                    cmd.Parameters.Add("@fecha", OleDbType.Date).Value = dr.Item("fecha")
                    cmd.Parameters.AddWithValue("@cuenta", dr.Item("cuenta"))
                    cmd.Parameters.AddWithValue("@cargos", dr.Item("cargo"))
                    cmd.Parameters.AddWithValue("@creditos", dr.Item("credito"))
                    cmd.Parameters.AddWithValue("@depto", dr.Item("CLAVE_CENTRO"))
                    cmd.Parameters.AddWithValue("@origen", dr.Item("diario"))
                    cmd.Parameters.AddWithValue("@referc", dr.Item("descripcion"))
                    cmd.Parameters.AddWithValue("@refern", dr.Item("referencia_n"))
                    cmd.ExecuteNonQuery()
                Next



                ' Runs once after all inserts and sets the same date on every row with refern > 0.
                ' Example: if the last row's fecha is 15/03, every such row gets fhapago 15/03,
                ' including rows from earlier dates.
                CON1 = "UPDATE " & auxiliar & " SET fhapago=? WHERE (refern>0)"
                cmd.CommandText = CON1
                cmd.Parameters.Clear()
                cmd.Parameters.Add("@fhapago", OleDbType.Date).Value = fecha_pago
                cmd.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaEstandar : " & ex.Message)
            Finally
                ' Only the dBASE connection is closed here. GetPolizaNominaEstandar opens and
                ' disposes its own SQL connection.
                cn.Close()
            End Try
        End Sub
        ''' <summary>
        ''' Reads standard payroll movements filtered by payroll type, period, date range and
        ''' company. The caller needs the columns fecha, cuenta, cargo, credito, CLAVE_CENTRO,
        ''' diario, descripcion and referencia_n. On error it shows a message and returns Nothing.
        ''' </summary>
        Private Function GetPolizaNominaEstandar(ByVal ClavePeriodo As String, ByVal FechaInicial As DateTime, ByVal FechaFinal As DateTime, ByVal CveEmpresa As String, ByVal CveTipoNomina As String) As DataTable
            Dim dt As New DataTable
            Dim cn As SqlClient.SqlConnection
            Dim cmd As SqlClient.SqlCommand
            Dim da As SqlClient.SqlDataAdapter
            Try
                cn = New SqlClient.SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
                cn.Open()
                cmd = New SqlClient.SqlCommand
                cmd.Connection = cn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaEstandar_"
                ' The payroll type and company are trimmed again here, so callers that skip
                ' trimming still match.
                cmd.Parameters.Add("@CLAVE_TIPONOMINA", CveTipoNomina.Trim)
                cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                cmd.Parameters.Add("@fecha_i", FechaInicial)
                cmd.Parameters.Add("@fecha_f", FechaFinal)
                cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                da = New SqlClient.SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaEstandar : " & ex.Message)
            Finally
                cn.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                cn.Dispose()
            End Try
        End Function
        ''' <summary>
        ''' Settlement (finiquitos) generator. Unlike the standard one, it uses FileName as the
        ''' folder exactly as given and inserts "\" before each file name. It reads rows by date
        ''' range only, and it sets no payment date afterwards.
        ''' </summary>
        Public Sub GeneraPolizaFiniquitosEstandar(ByVal interfase As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)
            Dim CON1 As String
            Dim auxiliar As String, path As String, pathFileTmp As String, connStr As String
            Dim cn As OleDbConnection
            Dim cnSql As SqlConnection
            Dim cmd As OleDbCommand
            Dim dt As New DataTable
            Dim dr As DataRow
            Dim cmd_ As SqlCommand
            Dim da As SqlDataAdapter

            Try

                path = FileName
                auxiliar = "ENL_OK"
                pathFileTmp = "ENL_OK_00"

                connStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & path & ";" & "Extended Properties=dBASE IV;User ID=Admin;Password=;"
                cn = New OleDbConnection(connStr)
                cn.Open()

                ' The check, the copy and the messages all build the path with an explicit "\", so
                ' FileName must not end with a separator. Otherwise the path contains a doubled
                ' one.
                If File.Exists(path & "\" & pathFileTmp & ".dbf") Then
                    Try
                        System.IO.File.Copy(path & "\" & pathFileTmp & ".dbf", path & "\" & auxiliar & ".dbf", True)
                    Catch ex As Exception
                        MessageBox.Show("El archivo (" & path & "\" & auxiliar & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End Try
                Else
                    MessageBox.Show("El archivo (" & path & "\" & pathFileTmp & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' The SQL connection is opened only after the template copy has succeeded. An
                ' early Exit Sub therefore leaves cnSql as Nothing, which Finally checks for.
                cnSql = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
                cnSql.Open()
                cmd_ = New SqlCommand
                cmd_.Connection = cnSql
                cmd_.CommandTimeout = 30000
                cmd_.CommandType = CommandType.StoredProcedure
                ' The procedure is filtered only by the two dates. Its rows must provide the same
                ' eight source columns that the standard generator inserts.
                cmd_.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"
                cmd_.Parameters.Add("@fecha_i", FechaInicio)
                cmd_.Parameters.Add("@fecha_f", FechaFin)
                da = New SqlDataAdapter(cmd_)
                da.Fill(dt)

                cmd = New OleDbCommand
                cmd.Connection = cn
                cmd.CommandType = CommandType.Text

                For Each dr In dt.Rows()

                    ' Same positional mapping as the standard generator: the parameters must be
                    ' added in the column order listed here.
                    CON1 = "INSERT INTO " & auxiliar & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) " & _
                            "VALUES(?,?,?,?,?,?,?,?)"
                    cmd.CommandText = CON1
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@fecha", OleDbType.Date).Value = dr.Item("fecha")
                    cmd.Parameters.AddWithValue("@cuenta", dr.Item("cuenta"))
                    cmd.Parameters.AddWithValue("@cargos", dr.Item("cargo"))
                    cmd.Parameters.AddWithValue("@creditos", dr.Item("credito"))
                    cmd.Parameters.AddWithValue("@depto", dr.Item("CLAVE_CENTRO"))
                    cmd.Parameters.AddWithValue("@origen", dr.Item("diario"))
                    cmd.Parameters.AddWithValue("@referc", dr.Item("descripcion"))
                    cmd.Parameters.AddWithValue("@refern", dr.Item("referencia_n"))
                    cmd.ExecuteNonQuery()
                Next


            Catch ex As Exception
                ' The message prefix names GeneraPolizaToSinfFiniquitosDbf rather than this
                ' method, so search for that text when tracing this error.
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosDbf : " & ex.Message)
            Finally

                cn.Close()
                ' The OLE DB connection is closed unconditionally. The SQL one is closed only if
                ' it was created.
                If cnSql IsNot Nothing Then cnSql.Close()
            End Try
        End Sub
        '----------------------------------------------------------------------------------------------------- 
        '----------------------------------------------------------------------------------------------------- 
        'GH VALNELOR Y CALVILIA 
        Public Sub GeneraPolizaIxbeFenCALVILIA(ByVal TipoPoliza As PolizaContableType, ByVal ClavePeriodo As String, _
                                            ByVal FechaInicio As Date, ByVal FechaFin As Date, _
                                            ByVal FileName As String, ByVal WithNomina As Boolean, _
                                            ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, _
                                            ByVal Comision As Double, ByVal Inactivos As String, _
                                            ByVal CveEmpresa As String, ByVal CveTipoNomina As String, _
                                            ByVal Inteface As Integer)

            ' Builds the IXBEFEN journal entry and exports it as Excel (interface 2) or text
            ' (interface 3), depending on Inteface.
            Dim archivo As String
            Dim path As String
            Dim tmpfile As String
            ' A VB array bound of 4 gives five slots, 0 to 4. These are the column names handed to
            ' the Excel export together with the movements table.
            Dim arr_col(4) As String

            Dim dtPolizaNomina As New DataTable

            Dim dtExcelFin As New DataTable
            Dim dtTableHeader As New DataTable


            Try

                path = LORVAVEX.PROCNASA.Funciones.mod_path_(FileName)
                tmpfile = "ENL_OK"

                arr_col(0) = "cuenta"
                arr_col(1) = "cargos"
                arr_col(2) = "creditos"
                arr_col(3) = "descripcion"
                arr_col(4) = "tipo"

                ' The nómina data is fetched with all filter arguments before the movements are
                ' read. Its return value is not read anywhere below.
                dtPolizaNomina = GetPolizaNominaIxbeFenCALVILIA(TipoPoliza, ClavePeriodo,
                                                                FechaInicio, FechaFin,
                                                                filtroSucursal, Comision,
                                                                Inactivos, CveTipoNomina, CveEmpresa)

                ' The movements table also holds the output file name in its archivo column.
                dtExcelFin = GetPolizaMovsIxbeFenCALVILIA(0)

                ' The name comes from the first row. An empty movements table throws here, and the
                ' Catch shows the error instead of the success message.
                archivo = dtExcelFin.Rows(0).Item("archivo")

                ' For interface 2 the name is used as returned. For interface 3, ".txt" is
                ' appended. Any other value exports nothing, yet the success message below is
                ' still shown.
                If (Inteface = 2) Then
                    Call ExportaDataGridToExcel(dtExcelFin, arr_col, path.Trim & archivo.Trim)
                ElseIf (Inteface = 3) Then
                    ' path and archivo are trimmed separately before being joined. Example: path
                    ' "C:\pol\" and archivo "IXB01 " give C:\pol\IXB01.txt.
                    Call ExportaPolizaCalviliaIxbeFenTXT(dtExcelFin, path.Trim & archivo.Trim & ".txt")
                End If


                ' This method shows its own confirmation, so the IXBEFEN branch of
                ' GeneraPolizaContable shows none.
                System.Windows.Forms.MessageBox.Show("Póliza generada satisfactoriamente.", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaIxbeFenCALVILIA : " & ex.Message)
            End Try
        End Sub
        '----------------------------------------------------------------------------------------------------- 
    End Class
End Namespace
