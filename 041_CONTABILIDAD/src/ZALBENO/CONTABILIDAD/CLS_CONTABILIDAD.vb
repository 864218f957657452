' Runs SQL Server stored procedures that produce accounting entry rows (date, account, charge,
' credit, cost center, journal code, description) and either returns the result tables to callers
' or exports the rows to files. The Shared methods at the top each wrap one procedure call:
' generating, reading back and grouping electronic entries, plus period and fiscal-year lookups.
' The instance methods export rows in two ways: they fill a dBASE table through the Jet OLE DB
' provider, or they write fixed-layout text lines built with FillStringRigth and FillStringLeft.
' Several text exporters get their rows from a private Get... fetcher, keep only certain origen
' values and apply account-prefix sign rules before writing. Each database call opens its own
' connection. Errors are shown in a message box and swallowed, so a failing call returns Nothing,
' 0 or an incomplete file instead of raising.
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports LORVAVEX.PROCNASA

Imports System.Data.OleDb

Namespace ZALBENO.CONTABILIDAD
Public Class CLS_CONTABILIDAD

    ''' <summary>
    ''' Sends ten filter values to the generating procedure and fills a local table only to make the
    ''' procedure run. The rows it returns are discarded in Finally, and the function has no Return,
    ''' so the caller gets no result; its effect is whatever the procedure changes on the server.
    ''' All string filters are trimmed first, so " 01 " is sent as "01". CadSuc and Interfase are
    ''' sent only by this method, not by the AfectaGpoUUID/BuscaGpoUUID pair below.
    ''' </summary>
    Public Shared Function GeneraPolizaElectronica( _
                                ByVal CveEmp As String, _
                                ByVal TipNom As String, _
                                ByVal CvePer As String, _
                                ByVal CadSuc As String, _
                                ByVal FecIni As Date, _
                                ByVal FecFin As Date, _
                                ByVal Agrupa As String, _
                                ByVal Interfase As Integer, _
                                ByVal FecPol As Date, _
                                ByVal FecPago As Date _
                            )

        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            ' CommandTimeout is in seconds, so 30000 lets a procedure run for about 8.3 hours
            ' before the client gives up. Every SQL command in this class uses the same value.
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_CONTABILIDAD_GeneraPolizaElectronica_"

            ' Parameters.Add(name, value) infers the SQL type from the .NET value: strings become
            ' text, Date values become date-time and Integer values become int. A Nothing string
            ' argument throws at .Trim, and that exception ends up in the Catch below.
            cmdNOM.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdNOM.Parameters.Add("@TIPO_NOMINA", TipNom.Trim)
            cmdNOM.Parameters.Add("@CLAVE_PERIODO", CvePer.Trim)
            cmdNOM.Parameters.Add("@CADSUC", CadSuc.Trim)
            cmdNOM.Parameters.Add("@fecha_i", FecIni)
            cmdNOM.Parameters.Add("@fecha_f", FecFin)
            cmdNOM.Parameters.Add("@AGRUPA", Agrupa.Trim)
            cmdNOM.Parameters.Add("@INTERFASE", Interfase)
            cmdNOM.Parameters.Add("@fecpol", FecPol)
            cmdNOM.Parameters.Add("@fecpago", FecPago)

            adpNOM = New SqlDataAdapter(cmdNOM)
            ' Fill opens no second connection; it executes the stored procedure on the connection
            ' that is already open and copies any result set into tbNOM.
            adpNOM.Fill(tbNOM)

        Catch ex As Exception
            ' The exception is reported and not rethrown, so the caller cannot tell that the call
            ' failed except from the message box.
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaElectronica : " + ex.Message)
        Finally
            ' Finally runs on both the success path and the error path, so the connection opened
            ' above is closed even when the procedure fails.
            cnNOM.Close()
            If Not cmdNOM Is Nothing Then cmdNOM.Dispose()
            tbNOM.Dispose()
            If Not adpNOM Is Nothing Then adpNOM.Dispose()
            cnNOM.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs a procedure that takes no parameters and returns its first result set. Because nothing
    ''' filters the call, the rows depend only on data already in the database. On any error the
    ''' message is shown and the function falls through to its end, so the caller receives Nothing
    ''' and must check for it before reading Rows.
    ''' </summary>
    Public Shared Function GetPolizaElectronicaTrabajadores() As DataTable
        Dim cnNOM As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim tb As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnNOM.Open()
            cmd = New SqlCommand()
            cmd.Connection = cnNOM
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaElectronicaTrabajadores_"

            adp = New SqlDataAdapter(cmd)
            adp.Fill(tb)

            ' Returning inside Try still runs Finally before control reaches the caller, so the
            ' connection is closed by the time the table is handed back.
            Return tb

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaElectronicaTrabajadores : " + ex.Message)
        Finally
            cnNOM.Close()
            cmd.Dispose()
            tb.Dispose()
            adp.Dispose()
            cnNOM.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same shape as GetPolizaElectronicaTrabajadores: it runs a procedure without parameters and
    ''' returns its rows, or Nothing after showing a message if anything throws.
    ''' </summary>
    Public Shared Function GetPolizaElectronicaPoliza() As DataTable
        Dim cnNOM As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim tb As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnNOM.Open()
            cmd = New SqlCommand()
            cmd.Connection = cnNOM
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaElectronicaPoliza_"

            adp = New SqlDataAdapter(cmd)
            adp.Fill(tb)

            Return tb

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaElectronicaPoliza : " + ex.Message)
        Finally
            cnNOM.Close()
            cmd.Dispose()
            tb.Dispose()
            adp.Dispose()
            cnNOM.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Sends the same seven filters as BuscaGpoUUIDPolizaElectronica, in the same order, plus the
    ''' GpoUUID integer, and returns the procedure's result set. Because the filter lists match, the
    ''' Integer that BuscaGpoUUID returns has the right type to pass back here as GpoUUID. Unlike
    ''' GeneraPolizaElectronica, this call sends no CadSuc or Interfase value. On error the function
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function AfectaGpoUUIDPolizaElectronica( _
                                ByVal CveEmp As String, _
                                ByVal TipNom As String, _
                                ByVal CvePer As String, _
                                ByVal FecIni As Date, _
                                ByVal FecFin As Date, _
                                ByVal FecPol As Date, _
                                ByVal Agrupa As String, _
                                ByVal GpoUUID As Integer _
                            ) As DataTable

        Dim cnNOM As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim tb As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnNOM.Open()
            cmd = New SqlCommand()
            cmd.Connection = cnNOM
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_AfectaGpoUUIDPolizaElectronica_"

            ' The string filters are trimmed before sending, as in the other Shared calls, so keys
            ' with stray spaces still match what the procedure compares against.
            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmd.Parameters.Add("@TIPO_NOMINA", TipNom.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", CvePer.Trim)
            cmd.Parameters.Add("@fecha_i", FecIni)
            cmd.Parameters.Add("@fecha_f", FecFin)
            cmd.Parameters.Add("@fecpol", FecPol)
            cmd.Parameters.Add("@AGRUPA", Agrupa.Trim)
            cmd.Parameters.Add("@GPOUUID", GpoUUID)

            adp = New SqlDataAdapter(cmd)
            adp.Fill(tb)

            Return tb

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.AfectaGpoUUIDPolizaElectronica : " + ex.Message)
        Finally
            cnNOM.Close()
            cmd.Dispose()
            tb.Dispose()
            adp.Dispose()
            cnNOM.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Looks up a single group number for the given filters by reading column GPOUUID from the
    ''' first row the procedure returns. Any further rows are ignored. When the result is empty, the
    ''' value is DBNull or the call fails, the function returns 0, so callers cannot tell "no group
    ''' yet" apart from an error by the value alone.
    ''' </summary>
    Public Shared Function BuscaGpoUUIDPolizaElectronica( _
                                ByVal CveEmp As String, _
                                ByVal TipNom As String, _
                                ByVal CvePer As String, _
                                ByVal FecIni As Date, _
                                ByVal FecFin As Date, _
                                ByVal FecPol As Date, _
                                ByVal Agrupa As String _
                            ) As Integer

        Dim cnNOM As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim tb As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnNOM.Open()
            cmd = New SqlCommand()
            cmd.Connection = cnNOM
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_BuscaGpoUUIDPolizaElectronica_"

            cmd.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmd.Parameters.Add("@TIPO_NOMINA", TipNom.Trim)
            cmd.Parameters.Add("@CLAVE_PERIODO", CvePer.Trim)
            cmd.Parameters.Add("@fecha_i", FecIni)
            cmd.Parameters.Add("@fecha_f", FecFin)
            cmd.Parameters.Add("@fecpol", FecPol)
            cmd.Parameters.Add("@AGRUPA", Agrupa.Trim)

            adp = New SqlDataAdapter(cmd)
            adp.Fill(tb)
            Dim DR As DataRow
            ' tb is created with New when it is declared, so in practice the decision here rests
            ' on the row count.
            If Not tb Is Nothing Then
                If tb.Rows.Count > 0 Then
                    DR = tb.Rows(0)
                    ' IIf evaluates both branches and returns Object, which is converted to
                    ' Integer on return. Examples: a first row holding 42 returns 42; DBNull
                    ' returns 0. If the column GPOUUID is absent, reading it throws, the Catch
                    ' runs, and the Integer default 0 comes back.
                    Return IIf(Not IsDBNull(DR("GPOUUID")), DR("GPOUUID"), 0)
                Else
                    Return 0
                End If
            Else
                Return 0
            End If

        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller gets 0, the
            ' Integer default.
            MessageBox.Show("CLS_CONTABILIDAD.BuscaGpoUUIDPolizaElectronica : " + ex.Message)
        Finally
            cnNOM.Close()
            cmd.Dispose()
            tb.Dispose()
            adp.Dispose()
            cnNOM.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the periods for a payroll type and company key, both trimmed. The parameters are
    ''' taken in the order (TipoNomina, CveEmpresa). Both are strings, so a call with the two
    ''' swapped still compiles and simply queries the wrong values. It returns Nothing after a
    ''' message on error.
    ''' </summary>
    Public Shared Function GetPeriodosByTipoNominaEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As DataTable
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim TBNOM As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresa_"

            ' The parameter names sent here (@TIPO_NOMINA, @CVEEMPRESA) must match the procedure's
            ' declared names exactly, because Add binds parameters by name.
            cmdNOM.Parameters.Add("@TIPO_NOMINA", TipoNomina.Trim)
            cmdNOM.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(TBNOM)

            Return TBNOM

        Catch ex As Exception
            MessageBox.Show("GetPeriodosByTipoNominaEmpresa : " + ex.Message)
        Finally
            cnNOM.Close()
            cmdNOM.Dispose()
            TBNOM.Dispose()
            adpNOM.Dispose()
            cnNOM.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows the procedure produces for one trimmed company key. It follows the same
    ''' open, fill, return pattern and gives Nothing after a message on error.
    ''' </summary>
    Public Shared Function GetEjerciciosAcumuladosEmpresa(ByVal CveEmpresa As String) As DataTable

        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_DECLARACION_GetEjerciciosAcumuladosEmpresa_"

            cmdNOM.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Return tbNOM

        Catch ex As Exception
            MessageBox.Show("GetEjerciciosAcumuladosEmpresa : " + ex.Message)
        Finally
            cnNOM.Close()
            cmdNOM.Dispose()
            tbNOM.Dispose()
            adpNOM.Dispose()
            cnNOM.Dispose()
        End Try
    End Function

#Region " Metodos Generacion Poliza a SinfNomina "

    ''' <summary>
    ''' Instance method that exports one period's entry rows into a dBASE file. It resolves a folder
    ''' from FileName with Funciones.mod_path_, opens that folder through the Jet provider, resets
    ''' ENL_OK.dbf from the ENL_OK_00.dbf template, fetches the rows from SQL Server and inserts
    ''' them one by one. The reset must come before the inserts so that each run starts from the
    ''' template's contents.
    ''' </summary>
    Public Sub GeneraPolizaToSinfNominaDbf(ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)

        Dim strConnection As String
        Dim cnnOleAerolite As OleDbConnection
        Dim ins_OleDB As OleDbCommand
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable
        Dim dr As DataRow
        Try

            Dim foxpro As String = Funciones.mod_path_(FileName)
            Dim ArchivoFox As String = "ENL_OK"
            Dim ArchivoFoxOK As String = "ENL_OK_00"

            ' With the Jet provider and the dBASE IV extended property, Data Source names a folder
            ' and each .dbf file in it is a table named after the file without its extension. That
            ' is why the INSERT below targets ENL_OK and the rows land in ENL_OK.dbf.
            strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + foxpro + ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            cnnOleAerolite = New OleDbConnection(strConnection)
            cnnOleAerolite.Open()

            ' If the template is missing, or the copy throws (File.Copy raises an IOException when
            ' the target is held open by another program), the user is warned and the method exits
            ' before any SQL Server work is done. The outer Finally still runs on these early
            ' exits.
            If System.IO.File.Exists(foxpro + ArchivoFoxOK + ".dbf") Then
                Try
                    ' Passing True as the third argument overwrites an existing ENL_OK.dbf. Each
                    ' run therefore begins from the template, and inserted rows replace a previous
                    ' run's output instead of piling onto it.
                    System.IO.File.Copy(foxpro + ArchivoFoxOK + ".dbf", foxpro + "\" + ArchivoFox + ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" + foxpro + ArchivoFox + ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" + foxpro + ArchivoFoxOK + ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            End If

            ' The connection string comes from SystemConnectionString, a different configuration
            ' property from the CONN_STRING_SIST used by the Shared lookups above.
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            ' The procedure's result must contain the columns fecha, cuenta, cargo, credito,
            ' CLAVE_CENTRO, diario and descripcion. A missing column throws inside the loop, which
            ' stops the export midway and keeps the rows already inserted.
            cmdNOM.CommandText = "sp_PRO_InterfaseSinfNominaActualFile_"

            cmdNOM.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdNOM.Parameters.Add("@fecha_i", FechaInicio)
            cmdNOM.Parameters.Add("@fecha_f", FechaFin)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            ins_OleDB = New OleDbCommand
            ins_OleDB.Connection = cnnOleAerolite
            ins_OleDB.CommandType = CommandType.Text

            ' One INSERT is issued per result row. OLE DB binds ? placeholders by position and
            ' ignores the parameter names, so the AddWithValue calls must stay in the same order
            ' as the column list. The mapping is: cargo to cargos, credito to creditos,
            ' CLAVE_CENTRO to depto, diario to origen, descripcion to referc. Null values are
            ' passed through as DBNull.
            For Each dr In tbNOM.Rows

                strConnection = "INSERT INTO " + ArchivoFox + "(fecha,cuenta,cargos,creditos,depto,origen,referc) VALUES(?,?,?,?,?,?,?)"
                ins_OleDB.CommandText = strConnection
                ' The same command object is reused for every row, so without Clear the second row
                ' would carry fourteen parameters and the positional binding would fail.
                ins_OleDB.Parameters.Clear()
                ins_OleDB.Parameters.AddWithValue("@fecha", dr("fecha"))
                ins_OleDB.Parameters.AddWithValue("@cuenta", dr("cuenta"))
                ins_OleDB.Parameters.AddWithValue("@cargos", dr("cargo"))
                ins_OleDB.Parameters.AddWithValue("@creditos", dr("credito"))
                ins_OleDB.Parameters.AddWithValue("@depto", dr("CLAVE_CENTRO"))
                ins_OleDB.Parameters.AddWithValue("@origen", dr("diario"))
                ins_OleDB.Parameters.AddWithValue("@referc", dr("descripcion"))
                ins_OleDB.ExecuteNonQuery()

            Next

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfNominaDbf : " + ex.Message)
        Finally
            ' Finally closes both connections. The Nothing check on cnNOM is needed because the
            ' early Exit Sub paths leave before the SQL connection is created.
            cnnOleAerolite.Close()
            If Not cnNOM Is Nothing Then cnNOM.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Same dBASE export as GeneraPolizaToSinfNominaDbf, with two differences. FileName is used
    ''' directly as the folder, with a "\" inserted before each file name. The procedure receives
    ''' only the date range. Because it resets and fills the same ENL_OK.dbf, running it after
    ''' another dBASE exporter on the same folder replaces that exporter's output.
    ''' </summary>
    Public Sub GeneraPolizaToSinfFiniquitosDbf(ByVal interfase As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)

        Dim strConnection As String
        Dim cnnOleAerolite As OleDbConnection
        Dim ins_OleDB As OleDbCommand
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable
        Dim dr As DataRow
        Try

            Dim foxpro As String = FileName
            Dim ArchivoFox As String = "ENL_OK"
            Dim ArchivoFoxOK As String = "ENL_OK_00"

            strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + foxpro + ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            cnnOleAerolite = New OleDbConnection(strConnection)
            cnnOleAerolite.Open()

            ' Here both the existence check and the copy build the path as folder + "\" + name, so
            ' FileName is expected without a trailing separator.
            If System.IO.File.Exists(foxpro + "\" + ArchivoFoxOK + ".dbf") Then
                Try
                    System.IO.File.Copy(foxpro + "\" + ArchivoFoxOK + ".dbf", foxpro + "\" + ArchivoFox + ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" + foxpro + "\" + ArchivoFox + ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" + foxpro + "\" + ArchivoFoxOK + ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            End If

            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            ' This procedure is called with only @fecha_i and @fecha_f, so the selection is driven
            ' by the date range alone.
            cmdNOM.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"

            cmdNOM.Parameters.Add("@fecha_i", FechaInicio)
            cmdNOM.Parameters.Add("@fecha_f", FechaFin)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            ins_OleDB = New OleDbCommand
            ins_OleDB.Connection = cnnOleAerolite
            ins_OleDB.CommandType = CommandType.Text

            For Each dr In tbNOM.Rows

                strConnection = "INSERT INTO " + ArchivoFox + "(fecha,cuenta,cargos,creditos,depto,origen,referc) VALUES(?,?,?,?,?,?,?)"
                ins_OleDB.CommandText = strConnection
                ins_OleDB.Parameters.Clear()
                ins_OleDB.Parameters.AddWithValue("@fecha", dr("fecha"))
                ins_OleDB.Parameters.AddWithValue("@cuenta", dr("cuenta"))
                ins_OleDB.Parameters.AddWithValue("@cargos", dr("cargo"))
                ins_OleDB.Parameters.AddWithValue("@creditos", dr("credito"))
                ins_OleDB.Parameters.AddWithValue("@depto", dr("CLAVE_CENTRO"))
                ins_OleDB.Parameters.AddWithValue("@origen", dr("diario"))
                ins_OleDB.Parameters.AddWithValue("@referc", dr("descripcion"))
                ins_OleDB.ExecuteNonQuery()

            Next

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosDbf : " + ex.Message)
        Finally
            cnnOleAerolite.Close()
            If Not cnNOM Is Nothing Then cnNOM.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes the period's rows as comma-separated text lines to NOMINA.txt in the folder that
    ''' Funciones.mod_path_ resolves from FileName. The SQL call is inlined here rather than made
    ''' through a fetcher, and every row the procedure returns is a candidate; only rows with a
    ''' non-zero charge are written. GeneraPolizaToSinfFiniquitosTxt writes to the same path, so the
    ''' two replace each other's output.
    ''' </summary>
    Public Sub GeneraPolizaToSinfNominaTxt(ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)

        Dim myStrConnection As String
        Dim myFileStream As FileStream
        Dim myStream As StreamWriter
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable
        Dim dr As DataRow
        Try

            Dim Path As String = Funciones.mod_path_(FileName)
            Dim FileTxt As String = Path + "ENL_OK.txt"
            ' The file written is NOMINA.txt; only this second assignment reaches the FileStream
            ' below.
            FileTxt = Path + "NOMINA.txt"
            Dim OldFileTxt As String = "ENL_OK_00"
            ' FileMode.Create creates the file or truncates an existing one. Because the file is
            ' opened before the query, a failing query still leaves an empty NOMINA.txt behind.
            myFileStream = New FileStream(FileTxt, FileMode.Create)
            ' Encoding.ASCII writes any character outside ASCII, such as an accented letter in a
            ' description, as "?".
            myStream = New StreamWriter(myFileStream, System.Text.Encoding.ASCII)

            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_PRO_InterfaseSinfNominaActualFile_"
            myStrConnection = "sp_CLS_CONTABILIDAD_InterfaseSinfNominaActualFile_"

            cmdNOM.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdNOM.Parameters.Add("@fecha_i", FechaInicio)
            cmdNOM.Parameters.Add("@fecha_f", FechaFin)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Dim FechaDr As Date
            Dim CuentaDr As String
            Dim CargoDr As Double
            Dim CreditoDr As Double
            Dim CcDr As String
            Dim diariodr As String
            Dim Descriptdr As String

            ' Each null column gets a default: today's date, an empty account, charge and credit
            ' 0, an empty cost center, journal "N" and an empty description. The IIf result is
            ' Object and is converted to the typed variable here, so a non-numeric cargo throws
            ' and ends the export in the Catch.
            For Each dr In tbNOM.Rows

                myStrConnection = ""
                FechaDr = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Date.Now.Date)
                CuentaDr = IIf(Not IsDBNull(dr("cuenta")), dr("cuenta"), "")
                CargoDr = IIf(Not IsDBNull(dr("cargo")), dr("cargo"), 0)
                CreditoDr = IIf(Not IsDBNull(dr("credito")), dr("credito"), 0)
                CcDr = IIf(Not IsDBNull(dr("CLAVE_CENTRO")), dr("CLAVE_CENTRO"), "")
                diariodr = IIf(Not IsDBNull(dr("diario")), dr("diario"), "N")
                Descriptdr = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")

                ' Field layout: eight-digit date, a comma, the account left-justified to 8 and a
                ' comma, the charge and then the credit each right-justified to 15 and followed by
                ' a comma, the cost center padded to 4 inside quotes, the quoted journal code,
                ' then 5 spaces, "0" and 7 spaces, a comma, a space and the trimmed description.
                myStrConnection += Format(FechaDr, "yyyyMMdd") + ","
                myStrConnection += FillStringRigth(CuentaDr, " ", 8) + ","
                ' A non-zero charge is formatted with at least one integer digit and two decimals,
                ' so 1234.5 becomes "1234.50" padded on the left with 8 spaces. A zero charge
                ' becomes 15 spaces, but such a line is never written because of the check at the
                ' end of the loop.
                myStrConnection += FillStringLeft(IIf(CargoDr <> 0, Format(CargoDr, "#######0.00"), ""), " ", 15) + ","
                ' A zero credit is printed as "0.00" rather than left blank, so the credit field
                ' always holds a number: 11 spaces followed by "0.00".
                myStrConnection += FillStringLeft(IIf(CreditoDr <> 0, Format(CreditoDr, "#######0.00"), "0.00"), " ", 15) + ","
                myStrConnection += """" + FillStringRigth(CcDr, " ", 4) + ""","
                myStrConnection += """" + diariodr + ""","
                ' These three appends add fixed filler between the journal code and the
                ' description: five spaces, the character "0" and seven spaces.
                myStrConnection += FillStringRigth("", " ", 5)
                myStrConnection += "0"
                myStrConnection += FillStringRigth("", " ", 7) + ","
                myStrConnection += " " + Descriptdr.Trim
                ' Only rows with a non-zero charge are written. A row with charge 0 and credit 500
                ' produces no line at all.
                If CargoDr <> 0 Then myStream.WriteLine(myStrConnection)

            Next

            ' Close flushes the StreamWriter buffer and closes the underlying FileStream. Closing
            ' it again in Finally has no further effect.
            myStream.Close()

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfNominaTxt : " + ex.Message)
        Finally
            ' On the error path this Close flushes the lines written so far and releases the file,
            ' leaving a partial NOMINA.txt.
            If Not myStream Is Nothing Then myStream.Close()
            cnNOM.Close()
            cmdNOM.Dispose()
            cnNOM.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Same comma-separated layout and null defaults as GeneraPolizaToSinfNominaTxt, but the rows
    ''' come from a procedure that receives only the date range. It also writes NOMINA.txt under the
    ''' resolved folder, so it truncates and replaces the other method's file.
    ''' </summary>
    Public Sub GeneraPolizaToSinfFiniquitosTxt(ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)

        Dim myStrConnection As String
        Dim myFileStream As FileStream
        Dim myStream As StreamWriter
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable
        Dim dr As DataRow
        Try

            Dim Path As String = Funciones.mod_path_(FileName)
            Dim FileTxt As String = Path + "ENL_OK.txt"
            FileTxt = Path + "NOMINA.txt"
            Dim OldFileTxt As String = "ENL_OK_00"
            myFileStream = New FileStream(FileTxt, FileMode.Create)
            myStream = New StreamWriter(myFileStream, System.Text.Encoding.ASCII)

            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            ' Only @fecha_i and @fecha_f are sent to this procedure, so ClavePeriodo does not
            ' narrow the selection.
            cmdNOM.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"
            myStrConnection = "sp_CLS_CONTABILIDAD_InterfaseSinfFiniquitosFile_"

            cmdNOM.Parameters.Add("@fecha_i", FechaInicio)
            cmdNOM.Parameters.Add("@fecha_f", FechaFin)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Dim FechaDr As Date
            Dim CuentaDr As String
            Dim CargoDr As Double
            Dim CreditoDr As Double
            Dim CcDr As String
            Dim diariodr As String
            Dim Descriptdr As String

            For Each dr In tbNOM.Rows

                myStrConnection = ""
                FechaDr = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Date.Now.Date)
                CuentaDr = IIf(Not IsDBNull(dr("cuenta")), dr("cuenta"), "")
                CargoDr = IIf(Not IsDBNull(dr("cargo")), dr("cargo"), 0)
                CreditoDr = IIf(Not IsDBNull(dr("credito")), dr("credito"), 0)
                CcDr = IIf(Not IsDBNull(dr("CLAVE_CENTRO")), dr("CLAVE_CENTRO"), "")
                diariodr = IIf(Not IsDBNull(dr("diario")), dr("diario"), "N")
                Descriptdr = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")

                myStrConnection += Format(FechaDr, "yyyyMMdd") + ","
                myStrConnection += FillStringRigth(CuentaDr, " ", 8) + ","
                myStrConnection += FillStringLeft(IIf(CargoDr <> 0, Format(CargoDr, "#######0.00"), ""), " ", 15) + ","
                myStrConnection += FillStringLeft(IIf(CreditoDr <> 0, Format(CreditoDr, "#######0.00"), "0.00"), " ", 15) + ","
                myStrConnection += """" + FillStringRigth(CcDr, " ", 4) + ""","
                myStrConnection += """" + diariodr + ""","
                myStrConnection += FillStringRigth("", " ", 5)
                myStrConnection += "0"
                myStrConnection += FillStringRigth("", " ", 7) + ","
                myStrConnection += " " + Descriptdr.Trim
                ' As in the other text exporters, a line is written only when the charge is
                ' non-zero.
                If CargoDr <> 0 Then myStream.WriteLine(myStrConnection)

            Next

            myStream.Close()

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosTxt : " + ex.Message)
        Finally
            If Not myStream Is Nothing Then myStream.Close()
            cnNOM.Close()
            cmdNOM.Dispose()
            cnNOM.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Writes fixed-width lines with no separators to nomina.txt. The rows come from
    ''' GetPolizaNomina: WithNomina adds the rows whose origen is 'N', then WithProvisiones adds
    ''' those whose origen is 'NP'. All selected 'N' rows therefore come before the 'NP' rows, other
    ''' origen values are never written, and with both flags False the file is created empty. Before
    ''' writing, charges on certain account prefixes have their sign flipped and their cost center
    ''' cleared.
    ''' </summary>
    Public Sub GeneraPolizaNominaToTxt(ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean)

        Dim myStrConnection As String
        Dim myFileStream As FileStream
        Dim myStream As StreamWriter
        Dim tbNOM As DataTable
        Dim tbNOMRows As DataTable
        Dim drr As DataRow
        Try

            Dim Path As String = Funciones.mod_path_(FileName)
            Dim FileTxt As String = Path + "nomina.txt"
            myFileStream = New FileStream(FileTxt, FileMode.Create)
            myStream = New StreamWriter(myFileStream, System.Text.Encoding.ASCII)

            ' If GetPolizaNomina fails, it shows its own message and returns Nothing. The Clone
            ' call on the next line then throws, and the Catch here shows a second message,
            ' leaving nomina.txt empty.
            tbNOM = GetPolizaNomina(ClavePeriodo, FechaInicio, FechaFin)
            ' Clone copies only the column schema. ImportRow then copies each selected row's
            ' values into it, so the filtered table keeps the columns the loop reads by name.
            tbNOMRows = tbNOM.Clone

            If WithNomina Then
                For Each drr In tbNOM.Select("origen='N'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            If WithProvisiones Then
                For Each drr In tbNOM.Select("origen='NP'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            Dim FechaDr As Date
            Dim CuentaDr As String
            Dim CargoDr As Double
            Dim CreditoDr As Double
            Dim CcDr As String
            Dim diariodr As String
            Dim Descriptdr As String

            ' Null handling is the same as in the comma-separated exporters: today's date, an
            ' empty account, zero amounts, an empty cost center, journal "N" and an empty
            ' description.
            For Each dr As DataRow In tbNOMRows.Rows

                myStrConnection = ""
                FechaDr = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Date.Now.Date)
                CuentaDr = IIf(Not IsDBNull(dr("cuenta")), dr("cuenta"), "")
                CargoDr = IIf(Not IsDBNull(dr("cargo")), dr("cargo"), 0)
                CreditoDr = IIf(Not IsDBNull(dr("credito")), dr("credito"), 0)
                CcDr = IIf(Not IsDBNull(dr("CLAVE_CENTRO")), dr("CLAVE_CENTRO"), "")
                diariodr = IIf(Not IsDBNull(dr("diario")), dr("diario"), "N")
                Descriptdr = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
                myStrConnection += Format(FechaDr, "yyyyMMdd")
                myStrConnection += FillStringRigth(CuentaDr, " ", 8)
                ' Sign rule, traced with a charge of 500. For "23210000", the charge becomes
                ' -500.00 and the cost center is blanked. For "23254700", the charge stays 500
                ' because 232547 is excluded, but the cost center is still blanked. For "03604212"
                ' or "11420100", the charge becomes negative and the cost center is kept. For
                ' "23401300", the account matches through the explicit 234013 test, so the charge
                ' is negated and the cost center blanked. An account shorter than six characters
                ' that starts with "232" is negated, because its short Mid result never equals an
                ' exclusion.
                If Mid(CuentaDr, 1, 3) = "232" Or Mid(CuentaDr, 1, 6) = "036042" Or Mid(CuentaDr, 1, 6) = "114201" Or Mid(CuentaDr, 1, 6) = "234013" Then
                    If Mid(CuentaDr, 1, 6) <> "232547" And Mid(CuentaDr, 1, 6) <> "232524" And Mid(CuentaDr, 1, 6) <> "232521" Then
                        CargoDr = CargoDr * -1
                    End If
                    If Mid(CuentaDr, 1, 6) <> "036042" And Mid(CuentaDr, 1, 6) <> "114201" Then
                        CcDr = ""
                    End If

                End If
                ' A negated charge prints with its minus sign, for example "-500.00"
                ' right-justified in 15. Since the value is still non-zero, the line is still
                ' written.
                myStrConnection += FillStringLeft(IIf(CargoDr <> 0, Format(CargoDr, "#######0.00"), ""), " ", 15)
                myStrConnection += FillStringLeft(IIf(CreditoDr <> 0, Format(CreditoDr, "#######0.00"), "0.00"), " ", 15)
                ' Unlike the comma-separated format, the cost center is not quoted and the journal
                ' code is appended raw, with no padding. The fixed prefix is 8 + 8 + 15 + 15 + 4 =
                ' 50 characters, and a journal code longer than one character shifts every later
                ' column.
                myStrConnection += FillStringRigth(CcDr, " ", 4)
                myStrConnection += diariodr
                myStrConnection += FillStringRigth("", " ", 5)
                myStrConnection += "0"
                myStrConnection += FillStringRigth("", " ", 7)
                myStrConnection += " " + Descriptdr.Trim
                If CargoDr <> 0 Then myStream.WriteLine(myStrConnection)

            Next
            ' This Close flushes the buffered lines on success; the Finally closes the stream
            ' again on the error path.
            myStream.Close()

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaNominaToTxt : " + ex.Message)
        Finally
            ' The tables are disposed only if they were assigned, which matters when the fetch
            ' failed before tbNOM or tbNOMRows was set.
            If Not myStream Is Nothing Then myStream.Close()
            If Not tbNOM Is Nothing Then tbNOM.Dispose()
            If Not tbNOMRows Is Nothing Then tbNOMRows.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Same fixed-width layout, null defaults and account sign rules as GeneraPolizaNominaToTxt.
    ''' Here the rows come from GetPolizaFiniquitos, with origen 'F' selected by WithNomina and 'FP'
    ''' by WithProvisiones, in that order. The output goes to nomina_fin.txt, so it does not replace
    ''' the nomina.txt written by the payroll exporters.
    ''' </summary>
    Public Sub GeneraPolizaFiniquitosToTxt(ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean)

        Dim myStrConnection As String
        Dim myFileStream As FileStream
        Dim myStream As StreamWriter
        Dim tbNOM As DataTable
        Dim tbNOMRows As DataTable
        Dim drr As DataRow
        Try

            Dim Path As String = Funciones.mod_path_(FileName)
            Dim FileTxt As String = Path + "nomina_fin.txt"
            myFileStream = New FileStream(FileTxt, FileMode.Create)
            myStream = New StreamWriter(myFileStream, System.Text.Encoding.ASCII)

            ' GetPolizaFiniquitos sends only the date range to its procedure, so ClavePeriodo does
            ' not filter these rows.
            tbNOM = GetPolizaFiniquitos(ClavePeriodo, FechaInicio, FechaFin)
            tbNOMRows = tbNOM.Clone

            If WithNomina Then
                For Each drr In tbNOM.Select("origen='F'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            If WithProvisiones Then
                For Each drr In tbNOM.Select("origen='FP'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            Dim FechaDr As Date
            Dim CuentaDr As String
            Dim CargoDr As Double
            Dim CreditoDr As Double
            Dim CcDr As String
            Dim diariodr As String
            Dim Descriptdr As String

            For Each dr As DataRow In tbNOMRows.Rows

                myStrConnection = ""
                FechaDr = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Date.Now.Date)
                CuentaDr = IIf(Not IsDBNull(dr("cuenta")), dr("cuenta"), "")
                CargoDr = IIf(Not IsDBNull(dr("cargo")), dr("cargo"), 0)
                CreditoDr = IIf(Not IsDBNull(dr("credito")), dr("credito"), 0)
                CcDr = IIf(Not IsDBNull(dr("CLAVE_CENTRO")), dr("CLAVE_CENTRO"), "")
                diariodr = IIf(Not IsDBNull(dr("diario")), dr("diario"), "N")
                Descriptdr = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
                myStrConnection += Format(FechaDr, "yyyyMMdd")
                myStrConnection += FillStringRigth(CuentaDr, " ", 8)
                ' Same prefix and exclusion tests as the payroll version. For example, "23252100"
                ' keeps its positive charge but loses its cost center, while "11420100" has its
                ' charge negated and keeps its cost center.
                If Mid(CuentaDr, 1, 3) = "232" Or Mid(CuentaDr, 1, 6) = "036042" Or Mid(CuentaDr, 1, 6) = "114201" Or Mid(CuentaDr, 1, 6) = "234013" Then
                    If Mid(CuentaDr, 1, 6) <> "232547" And Mid(CuentaDr, 1, 6) <> "232524" And Mid(CuentaDr, 1, 6) <> "232521" Then
                        CargoDr = CargoDr * -1
                    End If
                    If Mid(CuentaDr, 1, 6) <> "036042" And Mid(CuentaDr, 1, 6) <> "114201" Then
                        CcDr = ""
                    End If

                End If
                myStrConnection += FillStringLeft(IIf(CargoDr <> 0, Format(CargoDr, "#######0.00"), ""), " ", 15)
                myStrConnection += FillStringLeft(IIf(CreditoDr <> 0, Format(CreditoDr, "#######0.00"), "0.00"), " ", 15)
                myStrConnection += FillStringRigth(CcDr, " ", 4)
                myStrConnection += diariodr
                myStrConnection += FillStringRigth("", " ", 5)
                myStrConnection += "0"
                myStrConnection += FillStringRigth("", " ", 7)
                myStrConnection += " " + Descriptdr.Trim
                ' Rows whose charge is zero after the sign rule are skipped. Negation never turns
                ' a non-zero value into zero, so the sign rule does not change which rows are
                ' written.
                If CargoDr <> 0 Then myStream.WriteLine(myStrConnection)

            Next
            myStream.Close()

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaFiniquitosToTxt : " + ex.Message)
        Finally
            tbNOM.Dispose()
            tbNOMRows.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Private fetcher behind GeneraPolizaNominaToTxt. It sends the period key and date range, and
    ''' its result must include origen alongside the exported columns, because the caller filters on
    ''' it. On error it shows a message and returns Nothing.
    ''' </summary>
    Private Function GetPolizaNomina(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable

        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaActualFile_"

            cmdNOM.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdNOM.Parameters.Add("@fecha_i", FechaInicial)
            cmdNOM.Parameters.Add("@fecha_f", FechaFinal)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Return tbNOM

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNomina : " + ex.Message)
        Finally
            cnNOM.Close()
            If Not cmdNOM Is Nothing Then cmdNOM.Dispose()
            tbNOM.Dispose()
            If Not adpNOM Is Nothing Then adpNOM.Dispose()
            cnNOM.Dispose()
        End Try
    End Function

    Public Shared Function GetPolizaNominaGARVEREX(ByVal CveEmp As String, ByVal FilSuc As String, ByVal CveNom As String, ByVal CvePer As String, ByVal EdoFini As Integer, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal Comision As Double, ByVal AplicaCom As String, ByVal TipoPol As Integer) As DataTable

        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_POL_GetPolizaGARVEREX_"

            cmdNOM.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)
            cmdNOM.Parameters.Add("@filtroSucursales", FilSuc.Trim)
            cmdNOM.Parameters.Add("@cveNomina", CveNom.Trim)
            cmdNOM.Parameters.Add("@cvePeriodo", CvePer.Trim)
            cmdNOM.Parameters.Add("@EdoFiniquito", EdoFini)
            cmdNOM.Parameters.Add("@FecIni", FechaInicial)
            cmdNOM.Parameters.Add("@FecFin", FechaFinal)
            cmdNOM.Parameters.Add("@Comision", Comision)
            ' The literal 3 is sent on every call; callers have no way to choose another
            ' @Operacion value through this method.
            cmdNOM.Parameters.Add("@Operacion", 3)
            cmdNOM.Parameters.Add("@aplicacom", AplicaCom.Trim)
            cmdNOM.Parameters.Add("@tipopoliza", TipoPol)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Return tbNOM

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaGARVEREX : " + ex.Message)
        Finally
            cnNOM.Close()
            cmdNOM.Dispose()
            tbNOM.Dispose()
            adpNOM.Dispose()
            cnNOM.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Private fetcher behind GeneraPolizaFiniquitosToTxt. Only the date range is sent to the
    ''' procedure; the rows must carry origen values of 'F' and 'FP' for the caller's filters to
    ''' pick them up. It returns Nothing after a message on error.
    ''' </summary>
    Private Function GetPolizaFiniquitos(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosFile_"

            cmdNOM.Parameters.Add("@fecha_i", FechaInicial)
            cmdNOM.Parameters.Add("@fecha_f", FechaFinal)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Return tbNOM

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitos : " + ex.Message)
        Finally
            cnNOM.Close()
            cmdNOM.Dispose()
            tbNOM.Dispose()
            adpNOM.Dispose()
            cnNOM.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same fixed-width layout and account rules as GeneraPolizaNominaToTxt, with rows from
    ''' GetPolizaNominaBrisavanCancun. It writes nomina.txt as well.
    ''' </summary>
    Public Sub GeneraPolizaNominaToTextFile(ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean)

        Dim myStrConnection As String
        Dim myFileStream As FileStream
        Dim myStream As StreamWriter
        Dim tbNOM As DataTable
        Dim tbNOMRows As DataTable
        Dim drr As DataRow
        Try

            Dim Path As String = Funciones.mod_path_(FileName)
            Dim FileTxt As String = Path + "nomina.txt"
            myFileStream = New FileStream(FileTxt, FileMode.Create)
            myStream = New StreamWriter(myFileStream, System.Text.Encoding.ASCII)

            ' The rows come from GetPolizaNominaBrisavanCancun, which always sends "2" as the
            ' payroll type, so this exporter cannot be pointed at another payroll type through its
            ' arguments.
            tbNOM = GetPolizaNominaBrisavanCancun(ClavePeriodo, FechaInicio, FechaFin)
            tbNOMRows = tbNOM.Clone

            If WithNomina Then
                For Each drr In tbNOM.Select("origen='N'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            If WithProvisiones Then
                For Each drr In tbNOM.Select("origen='NP'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            Dim FechaDr As Date
            Dim CuentaDr As String
            Dim CargoDr As Double
            Dim CreditoDr As Double
            Dim CcDr As String
            Dim diariodr As String
            Dim Descriptdr As String

            For Each dr As DataRow In tbNOMRows.Rows

                myStrConnection = ""
                FechaDr = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Date.Now.Date)
                CuentaDr = IIf(Not IsDBNull(dr("cuenta")), dr("cuenta"), "")
                CargoDr = IIf(Not IsDBNull(dr("cargo")), dr("cargo"), 0)
                CreditoDr = IIf(Not IsDBNull(dr("credito")), dr("credito"), 0)
                CcDr = IIf(Not IsDBNull(dr("CLAVE_CENTRO")), dr("CLAVE_CENTRO"), "")
                diariodr = IIf(Not IsDBNull(dr("diario")), dr("diario"), "N")
                Descriptdr = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
                myStrConnection += Format(FechaDr, "yyyyMMdd")
                myStrConnection += FillStringRigth(CuentaDr, " ", 8)
                ' The account-prefix sign rule and cost-center blanking are the same as in
                ' GeneraPolizaNominaToTxt, so a change to one copy must be made in all three
                ' copies that use it.
                If Mid(CuentaDr, 1, 3) = "232" Or Mid(CuentaDr, 1, 6) = "036042" Or Mid(CuentaDr, 1, 6) = "114201" Or Mid(CuentaDr, 1, 6) = "234013" Then
                    If Mid(CuentaDr, 1, 6) <> "232547" And Mid(CuentaDr, 1, 6) <> "232524" And Mid(CuentaDr, 1, 6) <> "232521" Then
                        CargoDr = CargoDr * -1
                    End If
                    If Mid(CuentaDr, 1, 6) <> "036042" And Mid(CuentaDr, 1, 6) <> "114201" Then
                        CcDr = ""
                    End If

                End If
                myStrConnection += FillStringLeft(IIf(CargoDr <> 0, Format(CargoDr, "#######0.00"), ""), " ", 15)
                myStrConnection += FillStringLeft(IIf(CreditoDr <> 0, Format(CreditoDr, "#######0.00"), "0.00"), " ", 15)
                myStrConnection += FillStringRigth(CcDr, " ", 4)
                myStrConnection += diariodr
                myStrConnection += FillStringRigth("", " ", 5)
                myStrConnection += "0"
                myStrConnection += FillStringRigth("", " ", 7)
                myStrConnection += " " + Descriptdr.Trim
                If CargoDr <> 0 Then myStream.WriteLine(myStrConnection)

            Next
            myStream.Close()

        Catch ex As Exception
            ' A failure here is reported under the name GeneraPolizaNominaToTxt, so a message
            ' bearing that name can come from either method.
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaNominaToTxt : " + ex.Message)
        Finally
            ' Unlike GeneraPolizaNominaToTxt, this Finally does not close the stream; on the
            ' success path it was already closed after the loop.
            tbNOM.Dispose()
            tbNOMRows.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Private fetcher that sends the fixed payroll type "2", the period key and the date range.
    ''' Its error message reads GetPolizaNomina, so a failure here looks the same as one in that
    ''' fetcher.
    ''' </summary>
    Private Function GetPolizaNominaBrisavanCancun(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable
        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaBrisavanCc_"

            ' The string "2" is hard-coded as @TIPO_NOMINA; every call through this fetcher
            ' queries that one payroll type.
            cmdNOM.Parameters.Add("@TIPO_NOMINA", "2")
            cmdNOM.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdNOM.Parameters.Add("@fecha_i", FechaInicial)
            cmdNOM.Parameters.Add("@fecha_f", FechaFinal)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Return tbNOM

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNomina : " + ex.Message)
        Finally
            cnNOM.Close()
            cmdNOM.Dispose()
            tbNOM.Dispose()
            adpNOM.Dispose()
            cnNOM.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetPolizaNominaBrisavanCancun, with the same fixed "2" payroll type and the
    ''' same GetPolizaNomina error text, but it calls the finiquito procedure.
    ''' </summary>
    Private Function GetPolizaFiniquitosBrisavanCancun(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable
        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosBrisavanCc_"

            cmdNOM.Parameters.Add("@TIPO_NOMINA", "2")
            cmdNOM.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdNOM.Parameters.Add("@fecha_i", FechaInicial)
            cmdNOM.Parameters.Add("@fecha_f", FechaFinal)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Return tbNOM

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNomina : " + ex.Message)
        Finally
            cnNOM.Close()
            cmdNOM.Dispose()
            tbNOM.Dispose()
            adpNOM.Dispose()
            cnNOM.Dispose()
        End Try
    End Function

#End Region

#Region " Metodos Generacion Poliza a DALVOBEX "

    ''' <summary>
    ''' Same dBASE flow as GeneraPolizaToSinfNominaDbf: it resolves the folder, resets ENL_OK.dbf
    ''' from the ENL_OK_00.dbf template, fetches the rows and inserts one row per result row. The
    ''' rows come from the ByPeriodo procedure, and because the target is the same ENL_OK.dbf,
    ''' running this after another dBASE exporter on the same folder replaces that exporter's
    ''' output.
    ''' </summary>
    Public Sub GeneraPolizaToDalvobex(ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)

        Dim strConnection As String
        Dim cnnOleAerolite As OleDbConnection
        Dim ins_OleDB As OleDbCommand
        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable
        Dim dr As DataRow
        Try

            Dim foxpro As String = Funciones.mod_path_(FileName)
            Dim ArchivoFox As String = "ENL_OK"
            Dim ArchivoFoxOK As String = "ENL_OK_00"

            strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + foxpro + ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            cnnOleAerolite = New OleDbConnection(strConnection)
            cnnOleAerolite.Open()

            ' A missing template or a failed copy warns the user and exits before any rows are
            ' fetched. The SQL connection is still Nothing at that point, which is why the Finally
            ' checks it.
            If System.IO.File.Exists(foxpro + ArchivoFoxOK + ".dbf") Then
                Try
                    System.IO.File.Copy(foxpro + ArchivoFoxOK + ".dbf", foxpro + "\" + ArchivoFox + ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" + foxpro + ArchivoFox + ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" + foxpro + ArchivoFoxOK + ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            End If

            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaByPeriodo_"

            cmdNOM.Parameters.Add("@TIPO_", ClavePeriodo)
            cmdNOM.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdNOM.Parameters.Add("@fecha_i", FechaInicio)
            cmdNOM.Parameters.Add("@fecha_f", FechaFin)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            ins_OleDB = New OleDbCommand
            ins_OleDB.Connection = cnnOleAerolite
            ins_OleDB.CommandType = CommandType.Text

            For Each dr In tbNOM.Rows

                ' The column list and the positional parameter order must match, as in the other
                ' dBASE exporters, because OLE DB ignores the parameter names.
                strConnection = "INSERT INTO " + ArchivoFox + "(fecha,cuenta,cargos,creditos,depto,origen,referc) VALUES(?,?,?,?,?,?,?)"
                ins_OleDB.CommandText = strConnection
                ins_OleDB.Parameters.Clear()
                ins_OleDB.Parameters.AddWithValue("@fecha", dr("fecha"))
                ins_OleDB.Parameters.AddWithValue("@cuenta", dr("cuenta"))
                ins_OleDB.Parameters.AddWithValue("@cargos", dr("cargo"))
                ins_OleDB.Parameters.AddWithValue("@creditos", dr("credito"))
                ins_OleDB.Parameters.AddWithValue("@depto", dr("CLAVE_CENTRO"))
                ins_OleDB.Parameters.AddWithValue("@origen", dr("diario"))
                ins_OleDB.Parameters.AddWithValue("@referc", dr("descripcion"))
                ins_OleDB.ExecuteNonQuery()

            Next

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToDalvobex : " + ex.Message)
        Finally
            ' Closing the Jet connection releases the dBASE file so that the template copy on the
            ' next run can overwrite it.
            cnnOleAerolite.Close()
            If Not cnNOM Is Nothing Then cnNOM.Close()
        End Try

    End Sub

#End Region

#Region " Metodos Generacion Poliza Nomina a Impres "

    ''' <summary>
    ''' Monthly variant of the fixed-width export. It selects rows by the Mes string instead of a
    ''' period key, applies the same 'N'/'NP' origen filters in the same order and writes to
    ''' nomina.txt, replacing any file the period exporters left there. Its sign rule is simpler
    ''' than theirs.
    ''' </summary>
    Public Sub GeneraPolizaNominaToTxtMensual(ByVal Mes As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean)

        Dim myStrConnection As String
        Dim myFileStream As FileStream
        Dim myStream As StreamWriter
        Dim tbNOM As DataTable
        Dim tbNOMRows As DataTable
        Dim drr As DataRow
        Try

            Dim Path As String = Funciones.mod_path_(FileName)
            Dim FileTxt As String = Path + "nomina.txt"
            myFileStream = New FileStream(FileTxt, FileMode.Create)
            myStream = New StreamWriter(myFileStream, System.Text.Encoding.ASCII)

            ' GetPolizaNominaMensual passes Mes through as text without trimming, unlike the
            ' Shared lookups.
            tbNOM = GetPolizaNominaMensual(Mes, FechaInicio, FechaFin)
            tbNOMRows = tbNOM.Clone

            If WithNomina Then
                For Each drr In tbNOM.Select("origen='N'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            If WithProvisiones Then
                For Each drr In tbNOM.Select("origen='NP'")
                    tbNOMRows.ImportRow(drr)
                Next
            End If

            Dim FechaDr As Date
            Dim CuentaDr As String
            Dim CargoDr As Double
            Dim CreditoDr As Double
            Dim CcDr As String
            Dim diariodr As String
            Dim Descriptdr As String

            For Each dr As DataRow In tbNOMRows.Rows

                myStrConnection = ""
                FechaDr = IIf(Not IsDBNull(dr("fecha")), dr("fecha"), Date.Now.Date)
                CuentaDr = IIf(Not IsDBNull(dr("cuenta")), dr("cuenta"), "")
                CargoDr = IIf(Not IsDBNull(dr("cargo")), dr("cargo"), 0)
                CreditoDr = IIf(Not IsDBNull(dr("credito")), dr("credito"), 0)
                CcDr = IIf(Not IsDBNull(dr("CLAVE_CENTRO")), dr("CLAVE_CENTRO"), "")
                diariodr = IIf(Not IsDBNull(dr("diario")), dr("diario"), "N")
                Descriptdr = IIf(Not IsDBNull(dr("descripcion")), dr("descripcion"), "")
                myStrConnection += Format(FechaDr, "yyyyMMdd")
                myStrConnection += FillStringRigth(CuentaDr, " ", 8)
                ' Any account whose first three characters are "232" has its charge negated and
                ' its cost center blanked, with no exclusions. For example, "23254700" with a
                ' charge of 500 prints -500.00 here, while the period exporters keep that
                ' account's charge at 500.
                If Mid(CuentaDr, 1, 3) = "232" Then
                    CargoDr = CargoDr * -1
                    CcDr = ""
                End If
                myStrConnection += FillStringLeft(IIf(CargoDr <> 0, Format(CargoDr, "#######0.00"), ""), " ", 15)
                myStrConnection += FillStringLeft(IIf(CreditoDr <> 0, Format(CreditoDr, "#######0.00"), "0.00"), " ", 15)
                myStrConnection += FillStringRigth(CcDr, " ", 4)
                myStrConnection += diariodr
                myStrConnection += FillStringRigth("", " ", 5)
                myStrConnection += "0"
                myStrConnection += FillStringRigth("", " ", 7)
                myStrConnection += " " + Descriptdr.Trim
                ' As elsewhere, a line is written only when the charge is non-zero after the sign
                ' flip.
                If CargoDr <> 0 Then myStream.WriteLine(myStrConnection)

            Next
            myStream.Close()

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaNominaToTxtMensual : " + ex.Message)
        Finally
            ' The stream was closed after the loop on success, and only the tables are disposed
            ' here.
            tbNOM.Dispose()
            tbNOMRows.Dispose()
        End Try

    End Sub

    Private Function GetPolizaNominaMensual(ByVal Mes As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable

        Dim cnNOM As SqlConnection
        Dim cmdNOM As SqlCommand
        Dim adpNOM As SqlDataAdapter
        Dim tbNOM As New DataTable

        Try
            cnNOM = New SqlConnection(LORVAVEX.ESPIRIT.MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnNOM.Open()
            cmdNOM = New SqlCommand()
            cmdNOM.Connection = cnNOM
            cmdNOM.CommandTimeout = 30000
            cmdNOM.CommandType = CommandType.StoredProcedure
            cmdNOM.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaActualFile_mes_"

            cmdNOM.Parameters.Add("@mes", Mes)
            cmdNOM.Parameters.Add("@fecha_i", FechaInicial)
            cmdNOM.Parameters.Add("@fecha_f", FechaFinal)

            adpNOM = New SqlDataAdapter(cmdNOM)
            adpNOM.Fill(tbNOM)

            Return tbNOM

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaMensual : " + ex.Message)
        Finally
            cnNOM.Close()
            cmdNOM.Dispose()
            tbNOM.Dispose()
            adpNOM.Dispose()
            cnNOM.Dispose()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Left-justifies text in a fixed-width field. When the trimmed text is shorter than Length, it
    ''' returns the trimmed text followed by padding: "5101" with Length 8 becomes "5101" plus four
    ''' spaces, and "" with Length 5 becomes five spaces. Otherwise it returns the first Length
    ''' characters of the untrimmed Source. For example, "ABCDEFGHIJ" becomes "ABCDEFGH", and "
    ''' ABCDEFGH" becomes "  ABCDEF" because its leading spaces are kept. A Nothing Source throws at
    ''' Trim.
    ''' </summary>
    Private Function FillStringRigth(ByVal Source As String, ByVal Character As Char, ByVal Length As Integer) As String

        If Source.Trim.Length < Length Then
            Dim texto As String
            Dim dif As Integer
            ' dif is always at least 1 on this branch, so the New String call never receives a
            ' zero or negative count.
            dif = Length - Source.Trim.Length
            texto = Source.Trim + New String(Character, dif)
            Return texto
        Else
            Return Mid(Source, 1, Length)
        End If


    End Function

    ''' <summary>
    ''' Right-justifies text in a fixed-width field. "1234.50" with Length 15 becomes eight spaces
    ''' followed by "1234.50", and "" becomes fifteen spaces. Text whose trimmed length reaches
    ''' Length is cut to its first Length characters, so an amount string of 16 or more characters
    ''' loses its trailing digits. The amount fields rely on this helper for their fixed width.
    ''' </summary>
    Private Function FillStringLeft(ByVal Source As String, ByVal Character As Char, ByVal Length As Integer) As String

        If Source.Trim.Length < Length Then
            Dim texto As String
            Dim dif As Integer
            dif = Length - Source.Trim.Length
            texto = New String(Character, dif) + Source.Trim
            Return texto
        Else
            ' The cut uses the untrimmed Source, just as FillStringRigth does, so any leading
            ' spaces count toward the field width.
            Return Mid(Source, 1, Length)
        End If

    End Function

End Class
End Namespace
