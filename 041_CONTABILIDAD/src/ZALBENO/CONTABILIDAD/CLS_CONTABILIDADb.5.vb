' Builds accounting journal exports from payroll and settlement data that SQL Server stored
' procedures return. Two paths write into the dBASE table ENL_OK through Jet OLE DB, after copying
' ENL_OK_00.dbf over ENL_OK.dbf. A third path writes a comma-separated nomina.txt instead.
' GeneraPolizaNorberex and GeneraPolizaIxraLio pick a fetch function by TipoPoliza, copy the rows
' whose origen matches into a cloned table, and write one output record per kept row. Every fetch
' function opens its own connection from gCONFIG.SystemConnectionString, shows a message box on
' error and then returns Nothing, and the exporters report their own errors the same way without
' rethrowing.
Option Strict Off
Imports System.Data.OleDb
Imports CONTABILIDAD.ZALBENO.CONTABILIDAD.MOD_GENERAL
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.PROCNASA

Namespace ZALBENO.CONTABILIDAD
Partial Public Class CLS_CONTABILIDADb

    ''' <summary>
    ''' Exports settlement rows for the date range into ENL_OK.dbf inside the FileName directory,
    ''' which is used as given rather than passed through mod_path_. The stored procedure gets only
    ''' the two dates, and each returned row becomes one INSERT.
    ''' </summary>
    Public Sub GeneraPolizaFiniquitosRALMEDOR(interfase As String, FechaInicio As Date, FechaFin As Date, FileName As String)
        Dim cadena As String
        Dim cadena_DIR As String
        Dim cadena_DBF As String
        Dim cadena_DBF_FILE As String
        Dim ConnectionOLE As OleDbConnection
        Dim cmdOLE As OleDbCommand
        Dim ConnectionSQL As SqlConnection
        Dim cmdSQL As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable
        Dim drNODominaData As DataRow
        Try
            cadena_DIR = FileName
            cadena_DBF = "ENL_OK"
            cadena_DBF_FILE = "ENL_OK_00"
            ' With Jet's dBASE IV driver the Data Source is a folder and each .dbf file in it is a
            ' table, so ENL_OK in the INSERT below addresses ENL_OK.dbf in that folder.
            cadena = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & cadena_DIR & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            ConnectionOLE = New OleDbConnection(cadena)
            ConnectionOLE.Open()
            ' ENL_OK_00.dbf is copied over ENL_OK.dbf (overwrite True), so each run inserts into a
            ' fresh copy of that file instead of appending to the previous export. A missing
            ' source or a failed copy ends the method. Return still runs the Finally, which closes
            ' the OLE connection and skips the SQL connection because it is still Nothing.
            If IO.File.Exists(cadena_DIR & "\" & cadena_DBF_FILE & ".dbf") Then
                Try
                    IO.File.Copy(cadena_DIR & "\" & cadena_DBF_FILE & ".dbf", cadena_DIR & "\" & cadena_DBF & ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & cadena_DIR & "\" & cadena_DBF & ".dbf" & ") se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End Try
            Else
                MessageBox.Show("El archivo (" & cadena_DIR & "\" & cadena_DBF_FILE & ".dbf" & ") se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Data is fetched only after the dbf has been reset, so a missing ENL_OK_00.dbf ends
            ' the method without querying the database.
            ConnectionSQL = New SqlConnection(gCONFIG.SystemConnectionString)
            ConnectionSQL.Open()
            cmdSQL = New SqlCommand
            cmdSQL.Connection = ConnectionSQL
            ' CommandTimeout is in seconds, so the procedure may run for hours before it times
            ' out.
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"
            cmdSQL.Parameters.Add("@fecha_i", FechaInicio)
            cmdSQL.Parameters.Add("@fecha_f", FechaFin)
            daNomina = New SqlDataAdapter(cmdSQL)
            ' The whole result set is buffered in dtNomina before any INSERT runs, so the SQL
            ' connection is idle during the dbf writes.
            daNomina.Fill(dtNomina)
            cmdOLE = New OleDbCommand
            cmdOLE.Connection = ConnectionOLE
            cmdOLE.CommandType = CommandType.Text
            ' Rows are inserted one at a time with no transaction. A failure partway through
            ' leaves the rows already inserted in ENL_OK.dbf, and the catch reports the error.
            For Each drNODominaData In dtNomina.Rows()
                ' Text columns are wrapped in single quotes with embedded quotes doubled, so PAGO
                ' D'X is sent as 'PAGO D''X'. A DBNull concatenated with "" becomes an empty
                ' string. cargo, credito and referencia_n go in unquoted, as numbers.
                cadena = "INSERT INTO " & cadena_DBF & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) VALUES(" & _
                            "'" & Replace(drNODominaData("fecha") & "", "'", "''") & "'," & _
                            "'" & Replace(drNODominaData("cuenta") & "", "'", "''") & "'," & _
                             "" & drNODominaData("cargo") & "," & _
                            "" & drNODominaData("credito") & "" & _
                            ",'" & Replace(drNODominaData("CLAVE_CENTRO") & "", "'", "''") & "'" & _
                            ",'" & Replace(drNODominaData("diario") & "", "'", "''") & "'" & _
                           "," & "'" & Replace(drNODominaData("descripcion") & "", "'", "''") & "'" & _
                            "," & drNODominaData("referencia_n") & "" & ")"
                cmdOLE.CommandText = cadena
                cmdOLE.ExecuteNonQuery()
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosDbf : " & ex.Message)
        Finally
            If ConnectionOLE IsNot Nothing Then ConnectionOLE.Close()
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes nomina.txt in the directory that mod_path_ returns for FileName, one comma-separated
    ''' line per kept row. WithNomina and WithProvisiones act independently here, unlike in
    ''' GeneraPolizaIxraLio. With both true the base rows are written followed by the provision
    ''' rows; with both false the file is created but left empty.
    ''' </summary>
    Private Sub GeneraPolizaNorberex(ByVal TipoPoliza As PolizaContableType, _
                                      ByVal ClavePeriodo As String, _
                                      ByVal FechaInicio As Date, _
                                      ByVal FechaFin As Date, _
                                      ByVal FileName As String, _
                                      ByVal WithNomina As Boolean, _
                                      ByVal WithProvisiones As Boolean, _
                                      ByVal filtroSucursal As String, _
                                      ByVal CveEmpresa As String)
        Dim cadena As String
        Dim cadena_DIR As String
        Dim cadena_DBF As String
        Dim cadena_DBF_FILE As String
        Dim TXT As FileStream
        Dim TXTDATA As StreamWriter

        Dim dtPoliza, dtPolizas As DataTable
        Dim drPolizaData As DataRow
        Dim FechaPoliza As Date
        Dim cueta As String
        Dim cargos, abonos As Double
        Dim depto, diario, descripcion As String
        Dim filterNomina, filterProv As String
        Dim drFilter() As DataRow
        Dim dr As DataRow
        Dim Folio As String
        Try
            cadena_DIR = mod_path_(FileName)
            ' FileMode.Create truncates any existing nomina.txt, and ASCII encoding turns each
            ' non-ASCII character into a question mark.
            cadena_DBF = cadena_DIR & "nomina.txt"
            TXT = New FileStream(cadena_DBF, FileMode.Create)
            TXTDATA = New StreamWriter(TXT, System.Text.Encoding.ASCII)
            ' Only these two types are handled. Any other value leaves dtPoliza Nothing, so Clone
            ' raises and the catch shows the message. The same happens when the fetch function
            ' failed and returned Nothing.
            Select Case TipoPoliza
                Case PolizaContableType.vbNominaActual
                    dtPoliza = GetPolizaNominaNorberex(ClavePeriodo, FechaInicio, FechaFin, filtroSucursal, CveEmpresa.Trim())
                    filterNomina = "origen='N'"
                    filterProv = "origen='NP'"
                Case PolizaContableType.vbFiniquito
                    dtPoliza = GetPolizaFiniquitosNorberex(ClavePeriodo, FechaInicio, FechaFin, filtroSucursal, CveEmpresa.Trim())
                    filterNomina = "origen='F'"
                    filterProv = "origen='FP'"
            End Select
            ' Clone copies the columns without the rows, so ImportRow can copy selected rows into
            ' a table with the same schema.
            dtPolizas = dtPoliza.Clone()
            ' Base rows (origen N or F) are imported before provision rows (NP or FP), and that
            ' fixes their order in the file.
            If WithNomina Then
                drFilter = dtPoliza.Select(filterNomina)
                For Each dr In drFilter
                    dtPolizas.ImportRow(dr)
                Next
            End If
            If WithProvisiones Then
                drFilter = dtPoliza.Select(filterProv)
                For Each dr In drFilter
                    dtPolizas.ImportRow(dr)
                Next
            End If
            For Each drPolizaData In dtPolizas.Rows()
                cadena = ""
                ' IIf evaluates both branches and returns Object, which Option Strict Off converts
                ' implicitly. The fallbacks are today's date, an empty account, zero amounts, an
                ' empty centre and "N" for diario.
                FechaPoliza = IIf(Not IsDBNull(drPolizaData("fecha")), drPolizaData("fecha"), Date.Now.Date)
                cueta = IIf(Not IsDBNull(drPolizaData("cuenta")), drPolizaData("cuenta"), "")
                cargos = IIf(Not IsDBNull(drPolizaData("cargo")), drPolizaData("cargo"), 0)
                abonos = IIf(Not IsDBNull(drPolizaData("credito")), drPolizaData("credito"), 0)
                depto = IIf(Not IsDBNull(drPolizaData("CLAVE_CENTRO")), drPolizaData("CLAVE_CENTRO"), "")
                diario = IIf(Not IsDBNull(drPolizaData("diario")), drPolizaData("diario"), "N")
                descripcion = IIf(Not IsDBNull(drPolizaData("descripcion")), drPolizaData("descripcion"), "")

                Dim opcion As String

                ' The branch is chosen by comparing the whole filter text exactly, so any other
                ' spelling, spacing or set of branches falls to the last branch. In the first
                ' branch Folio depends on origen. dtPolizas only holds rows that matched the two
                ' origen filters, so one of the two Ifs always sets it.
                If filtroSucursal = "CLAVE_SUCURSAL in ('25')" Then
                    opcion = "JALSAVEL"
                    If (drPolizaData("origen") & "") = "N" Or (drPolizaData("origen") & "") = "F" Then
                        Folio = "PNXN"

                    End If
                    If (drPolizaData("origen") & "") = "NP" Or (drPolizaData("origen") & "") = "FP" Then
                        Folio = "PRXN"
                    End If
                ElseIf filtroSucursal = "CLAVE_SUCURSAL in ('21')" Then
                    opcion = "DELPHI"
                    Folio = "PNVD"
                ElseIf filtroSucursal = "CLAVE_SUCURSAL in ('34')" Then
                    opcion = "IMSA"
                    Folio = "PNIM"
                Else
                    opcion = "MENYUI"
                    Folio = "PNMY"
                End If

                ' Each line holds ten comma-separated fields: label, account, department, folio
                ' plus date digits, date, the constant Si, the constant 0, charges, credits, and
                ' the NOMINA DEL text.
                cadena = cadena & opcion
                cadena = cadena & ","
                cadena = cadena & FillStringRigth(cueta, " "c, 10)
                ' When the account starts with 1, 2 or 4, CLAVE_CENTRO is replaced by a fixed
                ' department string chosen by the same filter comparison. For example, account
                ' 2105 under the '21' filter gets 21-0-00000-000, while account 5101 keeps its
                ' row's CLAVE_CENTRO. An empty account has no first character and keeps
                ' CLAVE_CENTRO.
                If Mid(cueta, 1, 1) = "1" Or Mid(cueta, 1, 1) = "2" Or Mid(cueta, 1, 1) = "4" Then
                    If filtroSucursal = "CLAVE_SUCURSAL in ('25')" Then
                        depto = "25-0-00000-000"
                    Else
                        If filtroSucursal = "CLAVE_SUCURSAL in ('21')" Then
                            depto = "21-0-00000-000"
                        Else
                            If filtroSucursal = "CLAVE_SUCURSAL in ('34')" Then
                                depto = "34-0-00000-000"
                            Else
                                depto = "29-0-00000-000"
                            End If
                        End If
                    End If
                End If
                cadena = cadena & ","
                cadena = cadena & FillStringRigth(depto, " "c, 14)
                cadena = cadena & ","
                cadena = cadena & Folio
                ' ddMMyyyy yields eight digits that are appended directly to the four-letter
                ' folio, so this field is twelve characters long. The same digits end the NOMINA
                ' DEL text.
                cadena = cadena & Format(FechaPoliza, "ddMMyyyy")
                cadena = cadena & ","
                cadena = cadena & Format(FechaPoliza, "dd/MM/yyyy")
                cadena = cadena & ","
                cadena = cadena & "Si"
                cadena = cadena & ","
                cadena = cadena & "0"
                cadena = cadena & ","
                ' A zero charge is written as blanks, while a zero credit is written as 0.00.
                ' Nonzero amounts use #######0.00, so 1500 becomes 1500.00 and 0.456 becomes 0.46.
                ' FillStringLeft then brings each amount to width 15.
                cadena = cadena & FillStringLeft(IIf(cargos <> 0, Format(cargos, "#######0.00"), ""), " "c, 15)
                cadena = cadena & ","
                cadena = cadena & FillStringLeft(IIf(abonos <> 0, Format(abonos, "#######0.00"), "0.00"), " "c, 15)
                cadena = cadena & ","
                cadena = cadena & "NOMINA DEL "
                cadena = cadena & Format(FechaPoliza, "ddMMyyyy")
                ' Lines where both amounts are zero are skipped, so only rows that carry an amount
                ' reach the file.
                If cargos <> 0 Or abonos <> 0 Then
                    TXTDATA.WriteLine(cadena)
                End If
            Next
            ' Closing the writer flushes its buffer and also closes the underlying FileStream.
            TXTDATA.Close()
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaNorberex : " & ex.Message)
        Finally
            ' The writer owns the stream, so the FileStream is closed directly only when the
            ' writer was never created.
            If TXTDATA IsNot Nothing Then
                TXTDATA.Close()
            ElseIf TXT IsNot Nothing Then
                TXT.Close()
            End If
            If dtPoliza IsNot Nothing Then dtPoliza.Dispose()
            If dtPolizas IsNot Nothing Then dtPolizas.Dispose()
        End Try
    End Sub

    Private Function GetPolizaNominaNorberex(ByVal ClavePeriodo As String, _
                                              ByVal FechaInicial As Date, _
                                              ByVal FechaFinal As Date, _
                                              ByVal filtroSucursal As String, _
                                              ByVal CveEmpresa As String) As DataTable
        Dim ConnectionSQL As SqlConnection
        Dim cmdSQL As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable

        Try
            ConnectionSQL = New SqlConnection(gCONFIG.SystemConnectionString)
            ConnectionSQL.Open()
            cmdSQL = New SqlCommand
            cmdSQL.Connection = ConnectionSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaNorberex_"
            cmdSQL.Parameters.Add("@TIPO_NOMINA", "2")
            cmdSQL.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdSQL.Parameters.Add("@fecha_i", FechaInicial)
            cmdSQL.Parameters.Add("@fecha_f", FechaFinal)
            cmdSQL.Parameters.Add("@Sucursal", filtroSucursal)
            cmdSQL.Parameters.Add("@cveempresa", CveEmpresa.Trim())
            daNomina = New SqlDataAdapter(cmdSQL)
            daNomina.Fill(dtNomina)
            ' Return inside Try still runs the Finally block before control leaves the function.
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaNorberex : " & ex.Message)
        Finally
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Dispose()
        End Try
    End Function

    Private Function GetPolizaFiniquitosNorberex(ByVal ClavePeriodo As String, _
                                                  ByVal FechaInicial As Date, _
                                                  ByVal FechaFinal As Date, _
                                                  ByVal filtroSucursal As String, _
                                                  ByVal CveEmpresa As String) As DataTable
        Dim ConnectionSQL As SqlConnection
        Dim cmdSQL As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable

        Try
            ConnectionSQL = New SqlConnection(gCONFIG.SystemConnectionString)
            ConnectionSQL.Open()
            cmdSQL = New SqlCommand
            cmdSQL.Connection = ConnectionSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosNorberex_"
            cmdSQL.Parameters.Add("@TIPO_NOMINA", "")
            cmdSQL.Parameters.Add("@CLAVE_PERIODO", "")
            cmdSQL.Parameters.Add("@fecha_i", FechaInicial)
            cmdSQL.Parameters.Add("@fecha_f", FechaFinal)
            cmdSQL.Parameters.Add("@Sucursal", filtroSucursal)
            cmdSQL.Parameters.Add("@cveempresa", CveEmpresa.Trim())
            daNomina = New SqlDataAdapter(cmdSQL)
            daNomina.Fill(dtNomina)
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosNorberex : " & ex.Message)
        Finally
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fills ENL_OK.dbf like GeneraPolizaFiniquitosRALMEDOR, but with nomina, finiquito or
    ''' vbSindicalizados rows chosen by TipoPoliza, and without the refern column. The dbf is reset
    ''' before any data is fetched, so a later failure leaves ENL_OK.dbf as the fresh copy plus any
    ''' rows inserted so far.
    ''' </summary>
    Private Sub GeneraPolizaIxraLio(ByVal TipoPoliza As PolizaContableType, _
                                      ByVal ClavePeriodo As String, _
                                      ByVal FechaInicio As Date, _
                                      ByVal FechaFin As Date, _
                                      ByVal FileName As String, _
                                      ByVal WithNomina As Boolean, _
                                      ByVal WithProvisiones As Boolean, _
                                      ByVal filtroSucursal As String, _
                                      ByVal Monto As Double, ByVal CveEmpresa As String)
        Dim cadena As String
        Dim cadena_DIR As String
        Dim cadena_DBF As String
        Dim cadena_DBF_FILE As String
        Dim ConnectionOLE As OleDbConnection
        Dim cmdOLE As OleDbCommand
        Dim dtPoliza, dtPolizas As DataTable
        Dim drPolizaData As DataRow
        Dim FechaPoliza As Date
        Dim filterNomina, filterF As String
        Dim drFilter() As DataRow
        Dim dr As DataRow

        Try
            cadena_DIR = mod_path_(FileName)
            cadena_DBF = "ENL_OK"
            cadena_DBF_FILE = "ENL_OK_00"
            cadena = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & cadena_DIR & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            ConnectionOLE = New OleDbConnection(cadena)
            ConnectionOLE.Open()
            ' The source path is cadena_DIR followed directly by the file name, so it names a file
            ' inside the folder only when cadena_DIR ends with a separator. The destination path
            ' adds its own backslash.
            If IO.File.Exists(cadena_DIR & cadena_DBF_FILE & ".dbf") Then
                Try
                    IO.File.Copy(cadena_DIR & cadena_DBF_FILE & ".dbf", cadena_DIR & "\" & cadena_DBF & ".dbf", True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & cadena_DIR & cadena_DBF & ".dbf" & ") se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End Try
            Else
                MessageBox.Show("El archivo (" & cadena_DIR & cadena_DBF_FILE & ".dbf" & ") se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' vbSindicalizados ignores the period and the start date and passes Monto, the filter
            ' and the end date. Any other type leaves dtPoliza Nothing, and the method returns at
            ' the check below.
            Select Case TipoPoliza
                Case PolizaContableType.vbNominaActual
                    dtPoliza = GetPolizaNominaIxraLio(ClavePeriodo, FechaInicio, FechaFin, CveEmpresa)
                    filterNomina = "origen='N'"
                    filterF = "origen='NP'"
                Case PolizaContableType.vbFiniquito
                    dtPoliza = GetPolizaFiniquitosIxraLio(ClavePeriodo, FechaInicio, FechaFin, filtroSucursal, CveEmpresa)
                    filterNomina = "origen='F'"
                    filterF = "origen='FP'"
                Case PolizaContableType.vbSindicalizados
                    dtPoliza = GetPolizaSindicalizadosIxraLio(Monto, filtroSucursal, FechaFin)
                    filterNomina = "origen='S'"
                    filterF = "origen='SP'"
            End Select

            ' A fetch failure also returns Nothing after showing its own message, so this Return
            ' avoids a second error report.
            If dtPoliza Is Nothing Then Return
            dtPolizas = dtPoliza.Clone()
            ' Exactly one origen set is kept. WithNomina wins when both flags are set, provision
            ' rows are used only when WithNomina is false, and with neither flag the base rows are
            ' exported as if WithNomina were true.
            If WithNomina Then
                drFilter = dtPoliza.Select(filterNomina)
                For Each dr In drFilter
                    dtPolizas.ImportRow(dr)
                Next
            ElseIf WithProvisiones Then
                drFilter = dtPoliza.Select(filterF)
                For Each dr In drFilter
                    dtPolizas.ImportRow(dr)
                Next
            Else
                drFilter = dtPoliza.Select(filterNomina)
                For Each dr In drFilter
                    dtPolizas.ImportRow(dr)
                Next
            End If

            cmdOLE = New OleDbCommand
            cmdOLE.Connection = ConnectionOLE
            cmdOLE.CommandType = CommandType.Text
            For Each drPolizaData In dtPolizas.Rows()
                ' A DBNull fecha fails this conversion. That ends the loop through the catch,
                ' after the earlier rows have already been inserted.
                FechaPoliza = drPolizaData("fecha")
                ' Quoting follows the same rule as in GeneraPolizaFiniquitosRALMEDOR: text fields
                ' are quoted with single quotes doubled, and cargo and credito go in unquoted.
                cadena = "INSERT INTO " & cadena_DBF & "(fecha,cuenta,cargos,creditos,depto,origen,referc) VALUES(" & _
                         "'" & Replace(drPolizaData("fecha") & "", "'", "''") & "'," & _
                         "'" & Replace(drPolizaData("cuenta") & "", "'", "''") & "'," & _
                         "" & drPolizaData("cargo") & "," & _
                         "" & drPolizaData("credito") & "," & _
                         "'" & Replace(drPolizaData("CLAVE_CENTRO") & "", "'", "''") & "'," & _
                         "'" & Replace(drPolizaData("diario") & "", "'", "''") & "'," & _
                         "'" & Replace(drPolizaData("descripcion") & "", "'", "''") & "'" & _
                           ")"
                cmdOLE.CommandText = cadena
                cmdOLE.ExecuteNonQuery()
            Next
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaIxraLio : " & ex.Message)
        Finally
            If ConnectionOLE IsNot Nothing Then ConnectionOLE.Close()
            If dtPoliza IsNot Nothing Then dtPoliza.Dispose()
            If dtPolizas IsNot Nothing Then dtPolizas.Dispose()
        End Try
    End Sub

    Private Function GetPolizaNominaIxraLio(ByVal ClavePeriodo As String, _
                                     ByVal FechaInicial As Date, _
                                     ByVal FechaFinal As Date, ByVal cveemp As String) As DataTable
        Dim ConnectionSQL As SqlConnection
        Dim cmdSQL As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As DataTable = New DataTable()

        Try
            ConnectionSQL = New SqlConnection(gCONFIG.SystemConnectionString)
            ConnectionSQL.Open()
            cmdSQL = New SqlCommand
            cmdSQL.Connection = ConnectionSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaIxraLio_"
            cmdSQL.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmdSQL.Parameters.Add("@fecha_i", FechaInicial)
            cmdSQL.Parameters.Add("@fecha_f", FechaFinal)
            cmdSQL.Parameters.Add("@CVEEMP", cveemp.Trim())
            daNomina = New SqlDataAdapter(cmdSQL)
            daNomina.Fill(dtNomina)
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaIxraLio : " & ex.Message)
        Finally
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Dispose()
        End Try
    End Function

    Private Function GetPolizaFiniquitosIxraLio(ByVal ClavePeriodo As String, _
                                                    ByVal FechaInicial As Date, _
                                                    ByVal FechaFinal As Date, _
                                                    ByVal filtroSucursal As String, ByVal cveemp As String) As DataTable

        Dim ConnectionSQL As SqlConnection
        Dim cmdSQL As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As DataTable = New DataTable()

        Try
            ConnectionSQL = New SqlConnection(gCONFIG.SystemConnectionString)
            ConnectionSQL.Open()
            cmdSQL = New SqlCommand
            cmdSQL.Connection = ConnectionSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosIxraLio_"
            cmdSQL.Parameters.Add("@TIPO_NOMINA", "")
            cmdSQL.Parameters.Add("@CLAVE_PERIODO", "")
            cmdSQL.Parameters.Add("@fecha_i", FechaInicial)
            cmdSQL.Parameters.Add("@fecha_f", FechaFinal)
            cmdSQL.Parameters.Add("@Sucursal", filtroSucursal)
            cmdSQL.Parameters.Add("@cveemp", cveemp.Trim())
            daNomina = New SqlDataAdapter(cmdSQL)
            daNomina.Fill(dtNomina)
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosIxraLio : " & ex.Message)
        Finally
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Dispose()
        End Try
    End Function

    Private Function GetPolizaSindicalizadosIxraLio(ByVal MONTO As Double, ByVal filtroSucursal As String, ByVal FechaFin As Date) As DataTable
        Dim ConnectionSQL As SqlConnection
        Dim cmdSQL As SqlCommand
        Dim daNomina As SqlDataAdapter
        Dim dtNomina As New DataTable

        Try
            ConnectionSQL = New SqlConnection(gCONFIG.SystemConnectionString)
            ConnectionSQL.Open()
            cmdSQL = New SqlCommand
            cmdSQL.Connection = ConnectionSQL
            cmdSQL.CommandTimeout = 30000
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaSindicalizadosIxraLio_"
            cmdSQL.Parameters.Add("@Monto", MONTO)
            cmdSQL.Parameters.Add("@Sucursal", filtroSucursal)
            cmdSQL.Parameters.Add("@fecha", FechaFin)
            daNomina = New SqlDataAdapter(cmdSQL)
            daNomina.Fill(dtNomina)
            ' On success the filled table is returned. On error the catch shows a message and the
            ' function ends without a Return, which yields Nothing for GeneraPolizaIxraLio's
            ' check.
            Return dtNomina
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaSindicalizadosIxraLio : " & ex.Message)
        Finally
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Close()
            If cmdSQL IsNot Nothing Then cmdSQL.Dispose()
            dtNomina.Dispose()
            If daNomina IsNot Nothing Then daNomina.Dispose()
            If ConnectionSQL IsNot Nothing Then ConnectionSQL.Dispose()
        End Try
    End Function

End Class
End Namespace
