' Exports payroll and severance accounting entries from SQL Server into a dBASE table named
' ENL_OK, with one set of routines for each of the keys DALVOBEX, MELRIVAN and RALMEDOR. Each
' public export opens a Jet connection on a target folder and overwrites ENL_OK.dbf with a copy of
' the ENL_OK_00.dbf template, so every run starts from the template's rows. It then reads the
' entries, either through a private Get function or through a stored procedure called inline, and
' writes each row with a parameterized INSERT on one reused OleDb command. The payroll exports
' then run a single UPDATE that stamps a payment date. Errors caught in the Try blocks are shown
' in a message box instead of being rethrown.
Imports LORVAVEX.ESPIRIT

Namespace ZALBENO.CONTABILIDAD
Partial Public Class CLS_CONTABILIDADb

#Region "GENERA POLIZA NOMINA"

#Region "DALVOBEX"

    ''' <summary>
    ''' Fetches the DALVOBEX payroll entries for one period key and date range. On any error it shows
    ''' the message and returns Nothing instead of a table, so callers do not get an exception.
    ''' </summary>
    Private Function GetPolizaNominaDALVOBEX(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim cnx As System.Data.SqlClient.SqlConnection
        Dim cms As System.Data.SqlClient.SqlCommand
        Dim dta As System.Data.SqlClient.SqlDataAdapter
        Dim oDt As New System.Data.DataTable
        Try
            cnx = New SqlClient.SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnx.Open()
            cms = New SqlClient.SqlCommand
            With cms
                .Connection = cnx
                ' CommandTimeout is measured in seconds, so 30000 lets the procedure run for about
                ' eight hours and twenty minutes before the call is cancelled.
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaDalvobex_" 'SP
                ' SqlClient binds these parameters by name, so their order does not matter here,
                ' unlike the positional ? markers in the dBASE inserts.
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                .Parameters.Add("@fecha_i", FechaInicial)
                .Parameters.Add("@fecha_f", FechaFinal)
            End With
            dta = New SqlClient.SqlDataAdapter(cms)
            dta.Fill(oDt)
            ' The Finally block runs after this Return value is captured, so the connection is
            ' closed before the caller gets the filled table. On an exception nothing is returned,
            ' and the function yields Nothing.
            Return oDt
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaDALVOBEX : " & ex.Message)
        Finally
            ' Each object is checked for Nothing because an exception before it was constructed
            ' leaves it unassigned.
            If cnx IsNot Nothing Then cnx.Close()
            If cms IsNot Nothing Then cms.Dispose()
            oDt.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()
        End Try
    End Function

#End Region

#Region "pro_interfasep_02_b"

    ''' <summary>
    ''' Severance export for DALVOBEX. It rebuilds ENL_OK.dbf from the ENL_OK_00.dbf template and
    ''' appends one row per entry. FileName is used as the folder, with "\" put before each file
    ''' name.
    ''' </summary>
    Public Sub GeneraPolizaFiniquitosDALVOBEX(ByVal interfase As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)
        Dim CadenaSQL As String
        Dim dt As New DataTable
        Dim row As DataRow
        Dim mPath As String
        Dim mTmp As String
        Dim mSource As String

        Dim cnx_enl As OleDb.OleDbConnection
        Dim cms_enl As OleDb.OleDbCommand

        Dim cnx As System.Data.SqlClient.SqlConnection
        Dim cms As System.Data.SqlClient.SqlCommand
        Dim da As System.Data.SqlClient.SqlDataAdapter

        Dim Concepto As String
        Dim Cuenta As String
        Dim CtoCosto As String
        Try

            ' FileName is taken as the folder itself. For a folder F the template is
            ' F\ENL_OK_00.dbf and the work file is F\ENL_OK.dbf.
            mPath = FileName
            mTmp = "ENL_OK"
            mSource = "ENL_OK_00"

            'Abre Base de Datos
            CadenaSQL = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            ' Jet's dBASE driver treats the Data Source folder as the database and each .dbf file
            ' in it as a table, which is why the inserts name the table ENL_OK with no extension.
            cnx_enl = New OleDb.OleDbConnection(CadenaSQL)
            cnx_enl.Open()

            'Redirige a Archivo de Trabajao
            If IO.File.Exists(mPath & "\" & mSource & ".dbf") Then
                ' Copying with overwrite set to True discards whatever an earlier run left in
                ' ENL_OK.dbf. Any copy failure is reported as the file being busy, and the export
                ' ends with nothing written.
                Try
                    IO.File.Copy(mPath & "\" & mSource & ".dbf", mPath & "\" & mTmp & ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & mPath & "\" & mTmp & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            Else
                ' Without the template no work file is produced, so the export stops here. The
                ' Finally block still closes the Jet connection opened above.
                MessageBox.Show("El archivo (" & mPath & "\" & mSource & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            'Obtiene Datos
            cnx = New SqlClient.SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
            ' The severance rows come from sp_PRO_InterfaseSinfFiniquitosFile_, filtered only by
            ' the date range. Unlike the payroll exports, no period key is passed.
            cnx.Open()
            cms = New SqlClient.SqlCommand
            With cms
                .Connection = cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"
                .Parameters.Add("@fecha_i", FechaInicio)
                .Parameters.Add("@fecha_f", FechaFin)
            End With
            da = New SqlClient.SqlDataAdapter(cms)
            da.Fill(dt)

            'Prepara Comandos de Insert
            cms_enl = New OleDb.OleDbCommand
            ' One command object serves every row. Only its text and parameters change on each
            ' pass.
            cms_enl.Connection = cnx_enl
            cms_enl.CommandType = CommandType.Text

            'Inserta Deducciones
            For Each row In dt.Rows

                'Concepto Limpio
                If Not IsDBNull(row("cuenta")) Then Cuenta = row("cuenta") Else Cuenta = ""
                ' DBNull values become empty strings so the Trim calls below always have a string
                ' to work on. A null cuenta becomes "" and " 1105 " is written as "1105".
                If Not IsDBNull(row("descripcion")) Then Concepto = row("descripcion") Else Concepto = ""
                If Not IsDBNull(row("CLAVE_CENTRO")) Then CtoCosto = row("CLAVE_CENTRO") Else CtoCosto = ""

                ' Jet OLEDB binds ? markers by position, not by name. The Add calls below must
                ' therefore follow the column order fecha, cuenta, cargos, creditos, depto,
                ' origen, referc; the @ names are only labels.
                CadenaSQL = "INSERT INTO " & mTmp & "(" & _
                                    "fecha,cuenta,cargos,creditos,depto,origen,referc" & _
                                    ") VALUES(?,?,?,?,?,?,?)"

                cms_enl.CommandText = CadenaSQL
                ' Clear is needed because the command is reused. Without it, each row would append
                ' seven more parameters to those left by the previous rows.
                cms_enl.Parameters.Clear()
                ' The date is typed explicitly as OleDbType.Date so the dBASE date column receives
                ' a date. The other values take whatever type AddWithValue infers from the row
                ' value.
                cms_enl.Parameters.Add("@fecha", OleDb.OleDbType.Date).Value = row("fecha")
                cms_enl.Parameters.AddWithValue("@cuenta", Cuenta.Trim)
                ' The amounts are passed as read, so a null cargo or credito reaches the table as
                ' DBNull.
                cms_enl.Parameters.AddWithValue("@cargos", row("cargo"))
                cms_enl.Parameters.AddWithValue("@creditos", row("credito"))
                cms_enl.Parameters.AddWithValue("@depto", CtoCosto.Trim)
                cms_enl.Parameters.AddWithValue("@origen", row("diario"))
                cms_enl.Parameters.AddWithValue("@referc", Concepto.Trim)
                ' Each insert runs at once with no transaction. An error partway through leaves
                ' the rows already inserted in ENL_OK.dbf.
                cms_enl.ExecuteNonQuery()
            Next

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosDbf : " & ex.Message)
        Finally
            ' Both connections are closed on every exit path, including the early Exit Sub
            ' returns. The SQL connection is still Nothing when the export stopped before creating
            ' it, hence the check.
            If cnx_enl IsNot Nothing Then cnx_enl.Close()
            If cnx IsNot Nothing Then cnx.Close()
        End Try
    End Sub

#End Region

#End Region

#Region "MELRIVAN"

    ''' <summary>
    ''' MELRIVAN payroll export. It rebuilds ENL_OK.dbf from the template, inserts the period's
    ''' entries with their numeric reference, then stamps the payment date on the referenced rows.
    ''' </summary>
    Public Sub GeneraPolizaMELRIVAN(ByVal TipoPoliza As MOD_GENERAL.PolizaContableType, ByVal ClavePeriodo As String,
                                  ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String,
                                  ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal CveEmpresa As String)

        Dim CadenaSQL As String
        Dim dt As New DataTable
        Dim row As DataRow
        Dim mPath As String
        Dim mTmp As String
        Dim mSource As String

        Dim cnx_enl As OleDb.OleDbConnection
        Dim cms_enl As OleDb.OleDbCommand

        Dim cnx As System.Data.SqlClient.SqlConnection
        Dim cms As System.Data.SqlClient.SqlCommand
        Dim da As System.Data.SqlClient.SqlDataAdapter


        Dim mFhaPago As Date

        Try

            ' The folder here comes from LORVAVEX.PROCNASA.Funciones.mod_path_ applied to
            ' FileName. The template path is built as mPath & mSource with no separator added,
            ' while the copy target inserts "\".
            mPath = LORVAVEX.PROCNASA.Funciones.mod_path_(FileName)
            mTmp = "ENL_OK"
            mSource = "ENL_OK_00"

            'Abre Base de Datos
            CadenaSQL = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            cnx_enl = New OleDb.OleDbConnection(CadenaSQL)
            cnx_enl.Open()

            'Redirige a Archivo de Trabajao
            If IO.File.Exists(mPath & mSource & ".dbf") Then
                Try
                    IO.File.Copy(mPath & mSource & ".dbf", mPath & "\" & mTmp & ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & mPath & mTmp & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" & mPath & mSource & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            'Obtiene Datos
            dt = GetPolizaNominaMELRIVAN(ClavePeriodo, FechaInicio, FechaFin)
            ' GetPolizaNominaMELRIVAN returns Nothing after showing its own error, so the export
            ' stops here without inserts. ENL_OK.dbf then holds only the template rows copied
            ' above.
            If dt Is Nothing Then Exit Sub

            'Prepara Comandos de Insert
            cms_enl = New OleDb.OleDbCommand
            cms_enl.Connection = cnx_enl
            cms_enl.CommandType = CommandType.Text

            'Inserta Deducciones
            For Each row In dt.Rows

                ' mFhaPago is overwritten on every row, so after the loop it holds the fecha of
                ' the last row read. With rows dated d1, d2, d3 in that order, d3 is the date
                ' stamped below. CDate throws on a null fecha, and the Catch then ends the export.
                mFhaPago = CDate(row("fecha"))

                ' This insert adds the refern column, filled from referencia_n, which the UPDATE
                ' after the loop uses to choose rows.
                CadenaSQL = "INSERT INTO " & mTmp & "(" & _
                                    "fecha,cuenta,cargos,creditos,depto,origen,referc,refern" & _
                                    ") VALUES(?,?,?,?,?,?,?,?)"

                cms_enl.CommandText = CadenaSQL
                cms_enl.Parameters.Clear()
                cms_enl.Parameters.Add("@fecha", OleDb.OleDbType.Date).Value = row("fecha")
                ' Values go through exactly as read, with no trimming and with DBNull left as
                ' DBNull.
                cms_enl.Parameters.AddWithValue("@cuenta", row("cuenta"))
                cms_enl.Parameters.AddWithValue("@cargos", row("cargo"))
                cms_enl.Parameters.AddWithValue("@creditos", row("credito"))
                cms_enl.Parameters.AddWithValue("@depto", row("CLAVE_CENTRO"))
                cms_enl.Parameters.AddWithValue("@origen", row("diario"))
                cms_enl.Parameters.AddWithValue("@referc", row("descripcion"))
                cms_enl.Parameters.AddWithValue("@refern", row("referencia_n"))
                cms_enl.ExecuteNonQuery()

            Next

            ' One UPDATE stamps fhapago on every row whose refern is above zero, including any
            ' such rows that came with the template. Rows with refern of zero or null are left
            ' unchanged. If the procedure returned no rows, mFhaPago is still the default Date
            ' value.
            CadenaSQL = "UPDATE " & mTmp & " SET fhapago=? WHERE (refern>0)"

            cms_enl.CommandText = CadenaSQL
            cms_enl.Parameters.Clear()
            ' The insert command is reused here. Clear drops the eight insert parameters so the
            ' single ? binds to the payment date.
            cms_enl.Parameters.Add("@fhapago", OleDb.OleDbType.Date).Value = mFhaPago
            cms_enl.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("Genera Poliza MELRIVAN :  : " & ex.Message)
        Finally
            ' The Jet connection is closed on every path, including the early exits after the
            ' template checks.
            cnx_enl.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the MELRIVAN payroll entries for one period key and date range. On any error it shows
    ''' the message and returns Nothing.
    ''' </summary>
    Private Function GetPolizaNominaMELRIVAN(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim cnx As System.Data.SqlClient.SqlConnection
        Dim cms As System.Data.SqlClient.SqlCommand
        Dim dta As System.Data.SqlClient.SqlDataAdapter
        Dim oDt As New System.Data.DataTable
        Try
            cnx = New SqlClient.SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnx.Open()
            cms = New SqlClient.SqlCommand
            With cms
                .Connection = cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                ' This has the same shape as GetPolizaNominaDALVOBEX; only the stored procedure
                ' and the message text differ.
                .CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaMelrivan_" 'SP
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                .Parameters.Add("@fecha_i", FechaInicial)
                .Parameters.Add("@fecha_f", FechaFinal)
            End With
            dta = New SqlClient.SqlDataAdapter(cms)
            dta.Fill(oDt)
            ' The Finally cleanup below runs after this value is captured, so the SQL connection
            ' is closed before the caller reads the rows.
            Return oDt
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaMelrivan : " & ex.Message)
        Finally
            ' These checks cover an exception thrown before the connection, command or adapter was
            ' created.
            If cnx IsNot Nothing Then cnx.Close()
            If cms IsNot Nothing Then cms.Dispose()
            oDt.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' MELRIVAN severance export. The steps and procedure are the same as for DALVOBEX, but column
    ''' values are passed through as read, with no null-to-"" replacement or trimming.
    ''' </summary>
    Public Sub GeneraPolizaFiniquitosMELRIVAN(ByVal interfase As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String)
        Dim CadenaSQL As String
        Dim dt As New DataTable
        Dim row As DataRow
        Dim mPath As String
        Dim mTmp As String
        Dim mSource As String

        Dim cnx_enl As OleDb.OleDbConnection
        Dim cms_enl As OleDb.OleDbCommand

        Dim cnx As System.Data.SqlClient.SqlConnection
        Dim cms As System.Data.SqlClient.SqlCommand
        Dim da As System.Data.SqlClient.SqlDataAdapter

        Try

            ' FileName is the folder, and every path joins it with "\", as in
            ' GeneraPolizaFiniquitosDALVOBEX.
            mPath = FileName
            mTmp = "ENL_OK"
            mSource = "ENL_OK_00"

            'Abre Base de Datos
            CadenaSQL = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            cnx_enl = New OleDb.OleDbConnection(CadenaSQL)
            cnx_enl.Open()

            'Redirige a Archivo de Trabajao
            If IO.File.Exists(mPath & "\" & mSource & ".dbf") Then
                Try
                    ' An overwriting copy resets the work file to the template. A failure shows a
                    ' warning and ends the export before any data is read.
                    IO.File.Copy(mPath & "\" & mSource & ".dbf", mPath & "\" & mTmp & ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & mPath & "\" & mTmp & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" & mPath & "\" & mSource & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            'Obtiene Datos
            cnx = New SqlClient.SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnx.Open()
            cms = New SqlClient.SqlCommand
            With cms
                .Connection = cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                ' This is the same severance procedure as the DALVOBEX export, filtered by the
                ' date range alone.
                .CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"
                .Parameters.Add("@fecha_i", FechaInicio)
                .Parameters.Add("@fecha_f", FechaFin)
            End With
            da = New SqlClient.SqlDataAdapter(cms)
            da.Fill(dt)

            'Prepara Comandos de Insert
            cms_enl = New OleDb.OleDbCommand
            cms_enl.Connection = cnx_enl
            cms_enl.CommandType = CommandType.Text

            'Inserta Deducciones
            For Each row In dt.Rows

                ' The ? markers are positional, so the parameters added below must keep the column
                ' order of this list.
                CadenaSQL = "INSERT INTO " & mTmp & "(" & _
                                    "fecha,cuenta,cargos,creditos,depto,origen,referc" & _
                                    ") VALUES(?,?,?,?,?,?,?)"

                cms_enl.CommandText = CadenaSQL
                ' Clear removes the previous row's seven parameters before this row's values are
                ' bound.
                cms_enl.Parameters.Clear()
                cms_enl.Parameters.Add("@fecha", OleDb.OleDbType.Date).Value = row("fecha")
                ' Unlike the DALVOBEX severance export, cuenta, CLAVE_CENTRO and descripcion are
                ' not trimmed, and DBNull stays DBNull.
                cms_enl.Parameters.AddWithValue("@cuenta", row("cuenta"))
                cms_enl.Parameters.AddWithValue("@cargos", row("cargo"))
                cms_enl.Parameters.AddWithValue("@creditos", row("credito"))
                cms_enl.Parameters.AddWithValue("@depto", row("CLAVE_CENTRO"))
                cms_enl.Parameters.AddWithValue("@origen", row("diario"))
                cms_enl.Parameters.AddWithValue("@referc", row("descripcion"))
                cms_enl.ExecuteNonQuery()
            Next

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosDbf : " & ex.Message)
        Finally
            ' Both connections are closed here, including after the early exits. The SQL
            ' connection is Nothing when the export ended before the query, hence the check.
            If cnx_enl IsNot Nothing Then cnx_enl.Close()
            If cnx IsNot Nothing Then cnx.Close()
        End Try
    End Sub
#End Region

#Region "RALMEDOR"
    ''' <summary>
    ''' RALMEDOR payroll export. It follows the same steps as MELRIVAN: reset ENL_OK.dbf from the
    ''' template, insert the entries with refern, then stamp the payment date.
    ''' </summary>
    Public Sub GeneraPolizaRalmedor(ByVal TipoPoliza As MOD_GENERAL.PolizaContableType, ByVal ClavePeriodo As String,
                               ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String,
                               ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal CveEmpresa As String)

        Dim CadenaSQL As String
        Dim dt As New DataTable
        Dim row As DataRow
        Dim mPath As String
        Dim mTmp As String
        Dim mSource As String

        Dim cnx_enl As OleDb.OleDbConnection
        Dim cms_enl As OleDb.OleDbCommand

        Dim cnx As System.Data.SqlClient.SqlConnection
        Dim cms As System.Data.SqlClient.SqlCommand
        Dim da As System.Data.SqlClient.SqlDataAdapter


        Dim mFhaPago As Date

        Try

            ' The path comes from mod_path_ as in GeneraPolizaMELRIVAN, and the template and work
            ' file are named in the same way.
            mPath = LORVAVEX.PROCNASA.Funciones.mod_path_(FileName)
            mTmp = "ENL_OK"
            mSource = "ENL_OK_00"

            'Abre Base de Datos
            CadenaSQL = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            cnx_enl = New OleDb.OleDbConnection(CadenaSQL)
            cnx_enl.Open()

            'Redirige a Archivo de Trabajao
            If IO.File.Exists(mPath & mSource & ".dbf") Then
                Try
                    ' The overwriting copy resets ENL_OK.dbf to the template. A failure ends the
                    ' export with a warning and no rows written.
                    IO.File.Copy(mPath & mSource & ".dbf", mPath & "\" & mTmp & ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & mPath & mTmp & ".dbf) se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" & mPath & mSource & ".dbf) se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If


            'Obtiene Datos
            dt = GetPolizaNominaRALMEDOR(ClavePeriodo, FechaInicio, FechaFin)

            'Prepara Comandos de Insert
            cms_enl = New OleDb.OleDbCommand
            ' The loop and the UPDATE repeat the steps of GeneraPolizaMELRIVAN, including the
            ' refern column and the payment date taken from the last row.
            cms_enl.Connection = cnx_enl
            cms_enl.CommandType = CommandType.Text

            'Inserta Deducciones
            For Each row In dt.Rows

                ' After the loop this holds the fecha of the last row read. With rows dated d1
                ' then d2, d2 is the value written to fhapago.
                mFhaPago = CDate(row("fecha"))

                ' The eight ? markers are bound by position, in the column order listed here.
                CadenaSQL = "INSERT INTO " & mTmp & "(" & _
                                    "fecha,cuenta,cargos,creditos,depto,origen,referc,refern" & _
                                    ") VALUES(?,?,?,?,?,?,?,?)"

                cms_enl.CommandText = CadenaSQL
                ' Clearing before each row keeps exactly eight parameters on the reused command.
                cms_enl.Parameters.Clear()
                cms_enl.Parameters.Add("@fecha", OleDb.OleDbType.Date).Value = row("fecha")
                cms_enl.Parameters.AddWithValue("@cuenta", row("cuenta"))
                cms_enl.Parameters.AddWithValue("@cargos", row("cargo"))
                cms_enl.Parameters.AddWithValue("@creditos", row("credito"))
                cms_enl.Parameters.AddWithValue("@depto", row("CLAVE_CENTRO"))
                cms_enl.Parameters.AddWithValue("@origen", row("diario"))
                cms_enl.Parameters.AddWithValue("@referc", row("descripcion"))
                cms_enl.Parameters.AddWithValue("@refern", row("referencia_n"))
                cms_enl.ExecuteNonQuery()
            Next

            ' Every row with refern above zero gets the same payment date, whether it was inserted
            ' above or copied from the template.
            CadenaSQL = "UPDATE " & mTmp & " SET fhapago=? WHERE (refern>0)"

            cms_enl.CommandText = CadenaSQL
            cms_enl.Parameters.Clear()
            ' After Clear, the only parameter is the date, matching the single ? in the UPDATE.
            cms_enl.Parameters.Add("@fhapago", OleDb.OleDbType.Date).Value = mFhaPago
            cms_enl.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfNominaDbf : " & ex.Message)
        Finally
            ' The Jet connection is closed on every exit, including the early returns after the
            ' template checks.
            cnx_enl.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the RALMEDOR payroll entries for one period key and date range. On any error it
    ''' shows the message and returns Nothing.
    ''' </summary>
    Private Function GetPolizaNominaRALMEDOR(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim cnx As System.Data.SqlClient.SqlConnection
        Dim cms As System.Data.SqlClient.SqlCommand
        Dim dta As System.Data.SqlClient.SqlDataAdapter
        Dim oDt As New System.Data.DataTable
        Try
            cnx = New SqlClient.SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
            cnx.Open()
            cms = New SqlClient.SqlCommand
            With cms
                .Connection = cnx
                .CommandTimeout = 30000
                .CommandType = CommandType.StoredProcedure
                ' Same pattern as the other Get functions: the period key and both dates are sent,
                ' and the filled table is returned, or Nothing after an error message.
                .CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaRalmedor_" 'SP
                .Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                .Parameters.Add("@fecha_i", FechaInicial)
                .Parameters.Add("@fecha_f", FechaFinal)
            End With
            dta = New SqlClient.SqlDataAdapter(cms)
            dta.Fill(oDt)
            ' The Finally block below releases the connection, command and adapter once this value
            ' has been captured.
            Return oDt
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaRALMEDOR : " & ex.Message)
        Finally
            If cnx IsNot Nothing Then cnx.Close()
            If cms IsNot Nothing Then cms.Dispose()
            oDt.Dispose()
            If dta IsNot Nothing Then dta.Dispose()
            If cnx IsNot Nothing Then cnx.Dispose()
        End Try
    End Function
#End Region

End Class
End Namespace
