' Builds accounting policies (pólizas) for the IxbeFen and ZenraNor payroll interfaces from SQL
' Server stored procedures and writes them out as dBASE files, text files or exported tables. The
' "Get" functions each open their own SqlConnection, run one procedure and return the filled
' DataTable, or show a message and return Nothing on error. Three of the "Genera" routines first
' copy the template ENL_OK_00.dbf over ENL_OK.dbf in the target folder, then insert one row per
' procedure row through a Jet dBASE IV connection. GeneraPolizaZenraNorCALVILIA instead exports
' two movement tables to files named by the data, and ExportaPolizaCalviliaIxbeFenTXT writes a
' caller-supplied table as text lines.
Imports System.Data.SqlClient
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.PROCNASA

Namespace ZALBENO.CONTABILIDAD

    Partial Public Class CLS_CONTABILIDADb

#Region "GH Valnelor CALVILIA"

#Region "Interfase de Provisiones de Vacaciones GH Valnelor CALVILIA "

        '#######################################################################################
        '#######################Funcions para obtener datos del sistema#########################
        '#######################################################################################
        '-------------------------------------------------------------------------------------------------------
        Private Function GetPolizaNominaIxbeFenCALVILIA(ByVal TipoPoliza As Integer, ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal filtroSucursal As String, ByVal Comision As Double, ByVal Inactivos As String, ByVal CveTipoNomina As String, CveEmpresa As String) As DataTable

            ' Runs the IxbeFen payroll policy procedure with the period, date range, branch
            ' filter, commission, inactive flag, company key and payroll type, and returns its
            ' single result set; on any error it shows the message and returns Nothing.
            Dim cn As SqlConnection
            Dim cm As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                cn = New SqlConnection(gCONFIG.SystemConnectionString())
                cn.Open()

                cm = New SqlCommand()
                cm.Connection = cn
                ' CommandTimeout is in seconds, so 30000 allows about 8.3 hours before the call is
                ' abandoned.
                cm.CommandTimeout = 30000
                cm.CommandType = CommandType.StoredProcedure
                cm.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaIxbeFenCALVILIA_"
                cm.Parameters.Add("@TIPOPOLIZA", TipoPoliza)
                ' The payroll type and company keys are trimmed before sending, so CveTipoNomina
                ' or CveEmpresa being Nothing raises an error here, which the Catch reports.
                cm.Parameters.Add("@CLAVE_TIPONOMINA", CveTipoNomina.Trim)
                cm.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                cm.Parameters.Add("@fecha_i", FechaInicial)
                cm.Parameters.Add("@fecha_f", FechaFinal)
                cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                cm.Parameters.Add("@filtroSucursal", filtroSucursal)
                cm.Parameters.Add("@Comision", Comision)
                cm.Parameters.Add("@INACTIVOS", Inactivos)

                da = New SqlDataAdapter(cm)
                ' Fill opens no connection of its own here because cn is already open; it loads
                ' every row the procedure returns into dt.
                da.Fill(dt)

                Return dt

            Catch ex As Exception
                ' After the message the function falls off the end and returns Nothing, so callers
                ' must allow for a missing table.
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaIxbeFenCALVILIA : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cm IsNot Nothing Then cm.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        Private Function GetPolizaMovsIxbeFenCALVILIA(ByVal Tipo As String) As DataTable

            ' Fetches the movement rows for one type through a single @TIPO parameter; an integer
            ' argument such as 0 reaches Tipo as the string "0" and is trimmed before sending.
            Dim cn As SqlConnection
            Dim cm As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                cn = New SqlConnection(gCONFIG.SystemConnectionString())
                cn.Open()

                cm = New SqlCommand()
                cm.Connection = cn
                cm.CommandTimeout = 30000
                cm.CommandType = CommandType.StoredProcedure
                cm.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaMovsIxbeFenCALVILIA_"
                cm.Parameters.Add("@TIPO", Tipo.Trim)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)

                Return dt

            Catch ex As Exception
                ' As with the payroll query, the function returns Nothing after showing the error.
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaMovsIxbeFenCALVILIA : " & ex.Message)
            Finally
                cn.Close()
                cm.Dispose()
                dt.Dispose()
                da.Dispose()
                cn.Dispose()
            End Try

        End Function

        '#######################################################################################
        '#######################Funcions para generar la poliza de Finiquitos GH Valnelor CALVILIA#
        '#######################################################################################
        '-------------------------------------------------------------------------------------------------------
        Public Sub GeneraPolizaFiniquitosIxbeFenCALVILIA( _
        ByVal interfase As String, _
        ByVal FechaInicio As Date, _
        ByVal FechaFin As Date, _
        ByVal FileName As String)

            ' Fills ENL_OK.dbf with the settlement (finiquito) movements for a date range: it
            ' resets the file from its template, reads the rows from SQL Server and inserts them
            ' one by one.
            Dim Str As String
            Dim cn As OleDb.OleDbConnection
            Dim cm As OleDb.OleDbCommand

            Dim cnServer As SqlConnection
            Dim cmServer As SqlCommand
            Dim daServer As SqlDataAdapter
            Dim DtservidorSql As New DataTable

            Dim strPath As String
            Dim StrArchivo As String
            Dim StrArchivo00 As String

            Dim drx As DataRow

            Try

                strPath = FileName
                ' With the Jet dBASE provider each .dbf file in the folder is a table named after
                ' the file, so ENL_OK is the table written and ENL_OK_00 is its template.
                StrArchivo = "ENL_OK"
                StrArchivo00 = "ENL_OK_00"

                '----------Conectar al DBF 
                Str = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
                cn = New OleDb.OleDbConnection(Str)
                cn.Open()

                '----------Checar y existencia el archivo DBF inicial y borra el archivo 
                If File.Exists(strPath & "\" & StrArchivo00 & ".dbf") Then
                    Try
                        ' Overwriting ENL_OK.dbf with the template gives each run an empty
                        ' starting file, so rows from an earlier run are not carried into this
                        ' one.
                        File.Copy(strPath & "\" & StrArchivo00 & ".dbf", strPath & "\" & StrArchivo & ".dbf", True)
                    Catch EXC As Exception
                        MessageBox.Show("El archivo (" & strPath & "\" & StrArchivo & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Exit Sub inside the Try still runs the Finally, so the DBF connection
                        ' opened above is closed on this early exit too.
                        Exit Sub
                    End Try
                Else
                    MessageBox.Show("El archivo (" & strPath & "\" & StrArchivo00 & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Without the template the routine stops before touching SQL Server, leaving
                    ' ENL_OK.dbf as it was.
                    Exit Sub
                End If
                '----------------------- 
                cnServer = New SqlConnection(gCONFIG.SystemConnectionString())
                cnServer.Open()
                cmServer = New SqlCommand()
                cmServer.Connection = cnServer
                cmServer.CommandTimeout = 30000
                cmServer.CommandType = CommandType.StoredProcedure

                ' The settlement procedure takes only the two dates; the interfase argument is not
                ' sent.
                cmServer.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"

                cmServer.Parameters.Add("@fecha_i", FechaInicio)
                cmServer.Parameters.Add("@fecha_f", FechaFin)

                daServer = New SqlDataAdapter(cmServer)
                daServer.Fill(DtservidorSql)

                cm = New OleDb.OleDbCommand
                cm.Connection = cn
                cm.CommandType = CommandType.Text

                ' Each procedure row becomes one DBF record; a row count of zero leaves ENL_OK.dbf
                ' as the empty template copy.
                For Each drx In DtservidorSql.Rows

                    ' OLE DB text commands bind "?" markers by position, so the parameters below
                    ' must be added in exactly the order of this column list; their names are
                    ' ignored.
                    Str = "INSERT INTO " & StrArchivo & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) " & _
                         "VALUES(?,?,?,?,?,?,?,?)"

                    cm.CommandText = Str
                    cm.Parameters.Clear()
                    ' Concatenating with "" turns a DBNull text value into an empty string, so the
                    ' character columns never receive null.
                    cm.Parameters.AddWithValue("@fecha", drx("fecha") & "")
                    cm.Parameters.AddWithValue("@cuenta", drx("cuenta") & "")
                    ' Charges, credits and the numeric reference are passed as they come, so a
                    ' DBNull there is sent as a null value.
                    cm.Parameters.AddWithValue("@cargos", drx("cargo"))
                    cm.Parameters.AddWithValue("@creditos", drx("credito"))
                    cm.Parameters.AddWithValue("@depto", drx("CLAVE_CENTRO") & "")
                    cm.Parameters.AddWithValue("@origen", drx("diario") & "")
                    cm.Parameters.AddWithValue("@referc", drx("descripcion") & "")
                    cm.Parameters.AddWithValue("@refern", drx("referencia_n"))
                    ' Each insert is written on its own, so an error partway leaves the earlier
                    ' rows in ENL_OK.dbf and reports the failure through the Catch.
                    cm.ExecuteNonQuery()

                Next

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaFiniquitosIxbeFenCALVILIA : " & ex.Message)
            Finally
                ' The SQL connection is closed only when it was created, since the template checks
                ' can exit before it exists.
                cn.Close()
                If cnServer IsNot Nothing Then cnServer.Close()
            End Try

        End Sub

#End Region

#Region "Polizas a textos"

        ''' <summary>
        ''' Writes one text line per row of Tabla, built from the account, description, amount and
        ''' type columns, to the file named by NomArchivoTXT.
        ''' </summary>
        Public Sub ExportaPolizaCalviliaIxbeFenTXT(ByVal Tabla As DataTable, ByVal NomArchivoTXT As String)

            ' The writer is created before the Try, so a bad path or locked file raises to the
            ' caller instead of showing the method's message.
            Dim swTXT As StreamWriter = New StreamWriter(NomArchivoTXT)
            Dim dr As DataRow
            Dim Str As String
            Dim importe As Double



            Try

                For Each dr In Tabla.Rows

                    ' A row carries its amount in either cargos or creditos; a non-zero cargos is
                    ' used, otherwise creditos, e.g. cargos 0 and creditos 1250.5 give 1250.5.
                    importe = IIf(dr("cargos") <> 0, dr("cargos"), dr("creditos"))

                    Str = ""
                    ' InsertaCaracterEnCadena is called with 11 and a space filler for the account
                    ' and with 30 for the description, which Mid first cuts to at most 30
                    ' characters.
                    Str &= InsertaCaracterEnCadena(dr("cuenta").ToString.Trim, 11, 1, " ")
                    Str &= InsertaCaracterEnCadena(Mid(dr("desc_poliza").ToString.Trim, 1, 30), 30, 1, " ")
                    ' The amount follows the description with no separator and in the current
                    ' culture's default number format, and the type code is appended right after
                    ' it.
                    Str &= importe.ToString.Trim
                    Str &= dr("tipo").ToString.Trim

                    swTXT.WriteLine(Str)
                Next
                ' Closing in the Finally as well covers a row that throws midway; closing a writer
                ' that is already closed does nothing further.
                swTXT.Close()

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.ExportaPolizaCalviliaIxbeFenTXT : " & ex.Message)
            Finally
                swTXT.Close()
            End Try

        End Sub
#End Region


#End Region

#Region "ZenraNor CALVILIA"

        ''' <summary>
        ''' Produces the ZenraNor CALVILIA policy: it runs the payroll procedure, then exports the
        ''' type 0 (payroll) and type 1 (vacation provision) movement tables to files whose names
        ''' come from the data.
        ''' </summary>
        Public Sub GeneraPolizaZenraNorCALVILIA( _
        ByVal TipoPoliza As MOD_GENERAL.PolizaContableType, _
        ByVal ClavePeriodo As String, _
        ByVal FechaInicio As Date, _
        ByVal FechaFin As Date, _
        ByVal FileName As String, _
        ByVal WithNomina As Boolean, _
        ByVal WithProvisiones As Boolean, _
        ByVal filtroSucursal As String, _
        ByVal Comision As Double, _
        ByVal Inactivos As String, _
        ByVal CveEmpresa As String, _
        ByVal CveTipoNomina As String)


            Dim strPath As String
            Dim StrArchivo As String


            Dim arrCampos() As String
            Dim dtPoliza As New DataTable
            Dim dtSinNom As New DataTable
            Dim dtPropVac As New DataTable

            Try
                ' The folder comes from Funciones.mod_path_ applied to FileName and is joined
                ' directly to each file name below, with no separator added.
                strPath = LORVAVEX.PROCNASA.Funciones.mod_path_(FileName)
                StrArchivo = "ENL_OK"

                ' Only these five columns, in this order, are passed to each export.
                arrCampos = New String() {"cuenta", "cargos", "creditos", "descripcion", "tipo"}

                'Genera Poliza DBF
                dtPoliza = GetPolizaNominaZenraNorCALVILIA(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, filtroSucursal, Comision, Inactivos, CveTipoNomina, CveEmpresa)

                'Genera Poliza TXT NOMINA
                dtSinNom = GetPolizaMovsZenraNorCALVILIA(0)
                ' The output file name is read from the "archivo" column of the first row; an
                ' empty result or a Nothing table makes this line throw, and the outer Catch shows
                ' the error.
                StrArchivo = dtSinNom.Rows(0)("archivo")
                ' Both the folder and the file name are trimmed before being joined into the
                ' export path.
                ExportaDataGridToExcel(dtSinNom, arrCampos, strPath.Trim & StrArchivo.Trim)

                'Genera Poliza TXT PROVISION DE VACACIONES
                dtPropVac = GetPolizaMovsZenraNorCALVILIA(1)
                StrArchivo = dtPropVac.Rows(0)("archivo")
                ExportaDataGridToExcel(dtPropVac, arrCampos, strPath.Trim & StrArchivo.Trim)

                ' The success message is shown only when both exports finished without an
                ' exception.
                MessageBox.Show("Póliza generada satisfactoriamente.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaZenraNorCALVILIA : " & ex.Message)
            End Try


        End Sub

#Region "Polizas a textos"

        Private Function GetPolizaNominaZenraNorCALVILIA( _
        ByVal TipoPoliza As Integer, _
        ByVal ClavePeriodo As String, _
        ByVal FechaInicial As Date, _
        ByVal FechaFinal As Date, _
        ByVal filtroSucursal As String, _
        ByVal Comision As Double, _
        ByVal Inactivos As String, _
        ByVal CveTipoNomina As String, CveEmpresa As String) As DataTable

            ' Same call pattern as the IxbeFen payroll query, with the same nine parameters, but
            ' against the ZenraNor CALVILIA procedure; it returns Nothing after showing any error.
            Dim cn As SqlConnection
            Dim cm As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                cn = New SqlConnection(gCONFIG.SystemConnectionString())
                cn.Open()

                cm = New SqlCommand()
                cm.Connection = cn
                cm.CommandTimeout = 30000
                cm.CommandType = CommandType.StoredProcedure
                cm.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaZenraNorCALVILIA_"
                cm.Parameters.Add("@TIPOPOLIZA", TipoPoliza)
                cm.Parameters.Add("@CLAVE_TIPONOMINA", CveTipoNomina.Trim)
                cm.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                cm.Parameters.Add("@fecha_i", FechaInicial)
                cm.Parameters.Add("@fecha_f", FechaFinal)
                cm.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
                cm.Parameters.Add("@filtroSucursal", filtroSucursal)
                cm.Parameters.Add("@Comision", Comision)
                cm.Parameters.Add("@INACTIVOS", Inactivos)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaZenraNorCALVILIA : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cm IsNot Nothing Then cm.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function

        Private Function GetPolizaMovsZenraNorCALVILIA(ByVal Tipo As String) As DataTable

            ' Returns the ZenraNor CALVILIA movements for one type, whose rows carry the "archivo"
            ' file name read by GeneraPolizaZenraNorCALVILIA.
            Dim cn As SqlConnection
            Dim cm As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                cn = New SqlConnection(gCONFIG.SystemConnectionString())
                cn.Open()

                cm = New SqlCommand()
                cm.Connection = cn
                cm.CommandTimeout = 30000
                cm.CommandType = CommandType.StoredProcedure
                cm.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaMovsZenraNorCALVILIA_"
                cm.Parameters.Add("@TIPO", Tipo.Trim)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)

                Return dt

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaMovsZenraNorCALVILIA : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cm IsNot Nothing Then cm.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function
#End Region

        '#######################################################################################
        '#######################Funcions para generar la poliza de Finiquitos ZenraNor CALVILIA##
        '#######################################################################################
        '-------------------------------------------------------------------------------------------------------
        Public Sub GeneraPolizaFiniquitosZenraNorCALVILIA( _
        ByVal interfase As String, _
        ByVal FechaInicio As Date, _
        ByVal FechaFin As Date, _
        ByVal FileName As String)

            ' Runs the same steps as GeneraPolizaFiniquitosIxbeFenCALVILIA, with the same template
            ' copy, settlement procedure and DBF inserts, and differs only in the name shown on
            ' error.
            Dim Str As String
            Dim cn As OleDb.OleDbConnection
            Dim cm As OleDb.OleDbCommand

            Dim cnServer As SqlConnection
            Dim cmServer As SqlCommand
            Dim daServer As SqlDataAdapter
            Dim DtservidorSql As New DataTable

            Dim strPath As String
            Dim StrArchivo As String
            Dim StrArchivo00 As String

            Dim drx As DataRow

            Try

                ' FileName is the folder holding the .dbf files, joined with "\" before each file
                ' name.
                strPath = FileName
                StrArchivo = "ENL_OK"
                StrArchivo00 = "ENL_OK_00"

                '----------Conectar al DBF 
                Str = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
                cn = New OleDb.OleDbConnection(Str)
                cn.Open()

                '----------Checar y existencia el archivo DBF inicial y borra el archivo 
                If File.Exists(strPath & "\" & StrArchivo00 & ".dbf") Then
                    Try
                        ' Overwrite is True, so an existing ENL_OK.dbf is replaced; a lock on it
                        ' ends the routine with a warning.
                        File.Copy(strPath & "\" & StrArchivo00 & ".dbf", strPath & "\" & StrArchivo & ".dbf", True)
                    Catch EXC As Exception
                        MessageBox.Show("El archivo (" & strPath & "\" & StrArchivo & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End Try
                Else
                    MessageBox.Show("El archivo (" & strPath & "\" & StrArchivo00 & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                '----------------------- 
                cnServer = New SqlConnection(gCONFIG.SystemConnectionString())
                cnServer.Open()
                cmServer = New SqlCommand()
                cmServer.Connection = cnServer
                cmServer.CommandTimeout = 30000
                cmServer.CommandType = CommandType.StoredProcedure

                cmServer.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"

                cmServer.Parameters.Add("@fecha_i", FechaInicio)
                cmServer.Parameters.Add("@fecha_f", FechaFin)

                daServer = New SqlDataAdapter(cmServer)
                daServer.Fill(DtservidorSql)

                cm = New OleDb.OleDbCommand
                cm.Connection = cn
                cm.CommandType = CommandType.Text

                ' Each settlement row is inserted in the positional order of the column list
                ' below.
                For Each drx In DtservidorSql.Rows

                    Str = "INSERT INTO " & StrArchivo & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) " & _
                         "VALUES(?,?,?,?,?,?,?,?)"

                    cm.CommandText = Str
                    cm.Parameters.Clear()
                    cm.Parameters.AddWithValue("@fecha", drx("fecha") & "")
                    cm.Parameters.AddWithValue("@cuenta", drx("cuenta") & "")
                    cm.Parameters.AddWithValue("@cargos", drx("cargo"))
                    cm.Parameters.AddWithValue("@creditos", drx("credito"))
                    cm.Parameters.AddWithValue("@depto", drx("CLAVE_CENTRO") & "")
                    cm.Parameters.AddWithValue("@origen", drx("diario") & "")
                    cm.Parameters.AddWithValue("@referc", drx("descripcion") & "")
                    cm.Parameters.AddWithValue("@refern", drx("referencia_n"))
                    cm.ExecuteNonQuery()

                Next

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaFiniquitosZenraNorCALVILIA : " & ex.Message)
            Finally
                ' Closing here also runs after the early Exit Sub branches above.
                cn.Close()
                If cnServer IsNot Nothing Then cnServer.Close()
            End Try

        End Sub

#End Region


        Public Sub GeneraPolizaZenraNor( _
        ByVal TipoPoliza As MOD_GENERAL.PolizaContableType, _
        ByVal ClavePeriodo As String, _
        ByVal FechaInicio As Date, _
        ByVal FechaFin As Date, _
        ByVal FileName As String, _
        ByVal WithNomina As Boolean, _
        ByVal WithProvisiones As Boolean, _
        ByVal filtroSucursal As String, _
        ByVal Comision As Double, _
        ByVal Inactivos As String, _
        ByVal CveEmpresa As String)

            ' Fills ENL_OK.dbf with the ZenraNor payroll policy rows and then stamps the payment
            ' date on the records that have a numeric reference above zero.
            Dim strPath As String
            Dim StrArchivo As String
            Dim StrArchivo00 As String
            Dim vfhapago As Date
            Dim Str As String
            Dim cn As OleDb.OleDbConnection
            Dim cm As OleDb.OleDbCommand
            Dim cnServer As SqlConnection
            Dim cmServer As SqlCommand
            Dim daServer As SqlDataAdapter
            Dim DtservidorSql As New DataTable
            Dim drx As DataRow

            Try

                ' The folder comes from Funciones.mod_path_; the template check below joins it to
                ' the file name with no separator, while the copy target adds "\".
                strPath = LORVAVEX.PROCNASA.Funciones.mod_path_(FileName)
                StrArchivo = "ENL_OK"
                StrArchivo00 = "ENL_OK_00"

                '----------Conectar al DBF 
                Str = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
                cn = New OleDb.OleDbConnection(Str)
                cn.Open()

                '----------Checar y existencia el archivo DBF inicial y borra el archivo 
                If File.Exists(strPath & StrArchivo00 & ".dbf") Then
                    Try
                        File.Copy(strPath & StrArchivo00 & ".dbf", strPath & "\" & StrArchivo & ".dbf", True)
                    Catch EXC As Exception
                        MessageBox.Show("El archivo (" & strPath & StrArchivo & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End Try
                Else
                    MessageBox.Show("El archivo (" & strPath & StrArchivo00 & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                '-------------------- Obtiene Tabla de Nomina
                DtservidorSql = Me.GetPolizaNominaZenraNor(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, filtroSucursal, Comision, Inactivos)
                '------------------- Genera DBF de Poliza
                cm = New OleDb.OleDbCommand
                cm.Connection = cn
                cm.CommandType = CommandType.Text
                '----------------------- lee datos de poliza 
                For Each drx In DtservidorSql.Rows

                    ' vfhapago keeps the date of the last row read, which is the value the UPDATE
                    ' below writes to every matching record.
                    vfhapago = drx("fecha")

                    Str = "INSERT INTO " & StrArchivo & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) " & _
                         "VALUES(?,?,?,?,?,?,?,?)"
                    cm.CommandText = Str
                    cm.Parameters.Clear()
                    ' The "?" markers bind in the order these parameters are added, matching the
                    ' column list of the INSERT.
                    cm.Parameters.AddWithValue("@fecha", drx("fecha") & "")
                    cm.Parameters.AddWithValue("@cuenta", drx("cuenta") & "")
                    cm.Parameters.AddWithValue("@cargos", drx("cargo"))
                    cm.Parameters.AddWithValue("@creditos", drx("credito"))
                    cm.Parameters.AddWithValue("@depto", drx("CLAVE_CENTRO") & "")
                    cm.Parameters.AddWithValue("@origen", drx("diario") & "")
                    cm.Parameters.AddWithValue("@referc", drx("descripcion") & "")
                    cm.Parameters.AddWithValue("@refern", drx("referencia_n"))
                    cm.ExecuteNonQuery()
                Next

                ' The date is concatenated as text in the current culture's format inside quotes;
                ' with no rows vfhapago keeps the default Date value, and only records whose
                ' refern is above zero are changed.
                Str = "UPDATE " & StrArchivo & " SET fhapago='" & vfhapago & "' WHERE (refern>0)"
                cm.CommandText = Str
                ' Clearing the parameters leaves none for the UPDATE, whose value is already in
                ' the command text.
                cm.Parameters.Clear()
                cm.ExecuteNonQuery()

            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfNominaDbf : " & ex.Message)
            Finally
                ' Only the DBF connection is closed here; the SQL connection is opened and closed
                ' inside GetPolizaNominaZenraNor.
                cn.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Same call as GetPolizaNominaZenraNorCALVILIA, but without the company or payroll-type
        ''' parameters. On error it shows a message and returns Nothing.
        ''' </summary>
        Private Function GetPolizaNominaZenraNor( _
        ByVal TipoPoliza As Integer, _
        ByVal ClavePeriodo As String, _
        ByVal FechaInicial As Date, _
        ByVal FechaFinal As Date, _
        ByVal filtroSucursal As String, _
        ByVal Comision As Double, _
        ByVal Inactivos As String) As DataTable

            Dim cn As SqlConnection
            Dim cm As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                cn = New SqlConnection(gCONFIG.SystemConnectionString())
                cn.Open()

                cm = New SqlCommand()
                cm.Connection = cn
                ' The same 30000-second timeout as the other queries applies to this procedure.
                cm.CommandTimeout = 30000
                cm.CommandType = CommandType.StoredProcedure
                cm.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaZenraNor_"
                cm.Parameters.Add("@TIPOPOLIZA", TipoPoliza)
                cm.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                cm.Parameters.Add("@fecha_i", FechaInicial)
                cm.Parameters.Add("@fecha_f", FechaFinal)
                cm.Parameters.Add("@filtroSucursal", filtroSucursal)
                cm.Parameters.Add("@Comision", Comision)
                cm.Parameters.Add("@INACTIVOS", Inactivos)

                da = New SqlDataAdapter(cm)
                da.Fill(dt)

                Return dt

            Catch ex As Exception
                ' The message names the stored procedure rather than the method, so it can be
                ' traced straight to the database call.
                MessageBox.Show("sp_CLS_CONTABILIDAD_GetPolizaNominaZenraNor_ : " & ex.Message)
            Finally
                If cn IsNot Nothing Then cn.Close()
                If cm IsNot Nothing Then cm.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If cn IsNot Nothing Then cn.Dispose()
            End Try

        End Function


    End Class

End Namespace
