' Builds accounting journal entries (pólizas) from payroll and settlement data that SQL Server
' stored procedures return, for several companies. Each Get… function opens a connection on
' gCONFIG.SystemConnectionString, fills a DataTable from one procedure and returns it. Each
' Genera… routine then does one of three things with that table: returns it unchanged, inserts its
' rows into a dBASE table through Jet OLE DB, or writes them as fixed-width lines to a text file.
' The dBASE routines first copy the template ENL_OK_00.dbf over ENL_OK.dbf, insert the rows, and
' then stamp a payment date. Errors are shown in message boxes instead of being raised, so a
' caller receives Nothing or a partial output rather than an exception.
Imports System.IO
Imports System.Data.OleDb
Imports LORVAVEX.PROCNASA.Funciones
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Namespace ZALBENO.CONTABILIDAD
Partial Public Class CLS_CONTABILIDADb

#Region "Contabilidad Finiquitos ZENRANOR"


    ''' <summary>
    ''' Returns the rows that sp_PRO_InterfaseSinfFiniquitosFile_ produces for the date range
    ''' FechaInicio–FechaFin. The function result is assigned only after Fill succeeds, so on any
    ''' exception the caller receives Nothing and sees a message box. The interfase and FileName
    ''' arguments are not read here.
    ''' </summary>
    Public Function GeneraPolizaFiniquitosZenraNor(interfase As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String) As DataTable
        '
        ' ZENRANOR
        ' Llena con datos de finiquitos la tabla de contabilidad para proceder a su integración al archivo DOT
        '
        Dim lconOledb As OleDbConnection
        Dim SqlConnection As SqlClient.SqlConnection
        Dim sqlCommand As SqlClient.SqlCommand
        Dim adapter As SqlClient.SqlDataAdapter
        Dim Table As New DataTable
        Try
            SqlConnection = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            SqlConnection.Open()
                sqlCommand = New SqlClient.SqlCommand
                ' Genera la contabilidad para enviar a OnBase_DOt.
                sqlCommand.Connection = SqlConnection
                ' CommandTimeout is in seconds, so this waits up to 30000 seconds for the
                ' procedure; the same value is used by every query in this class.
                sqlCommand.CommandTimeout = 30000
                sqlCommand.CommandType = CommandType.StoredProcedure
                sqlCommand.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"
                sqlCommand.Parameters.Add("@fecha_i", FechaInicio)
                sqlCommand.Parameters.Add("@fecha_f", FechaFin)
                adapter = New SqlClient.SqlDataAdapter(sqlCommand)
                adapter.Fill(Table)
                ' Assigning to the function name sets the return value without leaving the method,
                ' so the Finally block still runs and closes the connection.
                GeneraPolizaFiniquitosZenraNor = Table
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosDbf : " & ex.Message)
        Finally
            If lconOledb IsNot Nothing Then lconOledb.Close()
            SqlConnection.Close()
        End Try

    End Function
#End Region

#Region "Contabilidad Intersindical RSA"
    ''' <summary>
    ''' Fills the dBASE table ENL_OK in the folder taken from FileName. It first resets ENL_OK from
    ''' its template, then inserts one row per line returned by GetPolizaNominaRSA. Finally it sets
    ''' fhapago on all rows whose refern is positive. WithNomina, WithProvisiones and CveEmpresa are
    ''' accepted but not read in this routine.
    ''' </summary>
    Public Sub GeneraPolizaRSA(TipoPoliza As PolizaContableType, ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, WithNomina As Boolean, WithProvisiones As Boolean, filtroSucursal As String, Comision As Double, Inactivos As String, CveEmpresa As String)
        '
        '   RSA
        '
        Dim lcStrs As String
        Dim lcPath As String
        Dim lcNomArchOrg As String
        Dim lcNomArchDst As String
        Dim ldFechaPago As Date
        ' establecemos la conexión
        '
        Dim lconOledb As OleDbConnection
        Dim lcmdOledb As OleDbCommand
        '
        ' Obtiene totales de Nomina o Finiquitos RSA
        '
        Dim DtPolizaNomina As DataTable = New DataTable
        Dim drPolizaNomina As DataRow
        '
        Try
            '
            lcPath = mod_path_(FileName)
            lcNomArchDst = "ENL_OK"
            lcNomArchOrg = "ENL_OK_00"
            '
            lcStrs = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lcPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            lconOledb = New OleDbConnection(lcStrs)

            ' Abrimos la conexión
            lconOledb.Open()

            ' Overwriting ENL_OK.dbf with ENL_OK_00.dbf discards whatever an earlier run inserted.
            ' Both Exit Sub paths below still pass through the Finally block, so the already
            ' opened OLE DB connection is closed.
            If File.Exists(lcPath & lcNomArchOrg & ".dbf") = True Then
                Try
                    File.Copy((lcPath & lcNomArchOrg & ".dbf"), (lcPath & "\" & lcNomArchDst & ".dbf"), True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & lcPath & lcNomArchDst & ".dbf" & ") se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" & lcPath & lcNomArchOrg & ".dbf" & ") se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            '
            DtPolizaNomina = GetPolizaNominaRSA(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, filtroSucursal, Comision, Inactivos)
            ' Grabamos el registro de la póliza
            lcmdOledb = New OleDbCommand
            lcmdOledb.Connection = lconOledb
            lcmdOledb.CommandType = CommandType.Text
            ' Each row must provide the columns fecha, cuenta, cargo, credito, CLAVE_CENTRO,
            ' diario, descripcion and referencia_n. Any missing column raises an exception and
            ' stops the loop partway, leaving the rows already inserted in place.
            For Each drPolizaNomina In DtPolizaNomina.Rows
                ' Only the last row's fecha survives the loop, and that value becomes the fhapago
                ' stamped below. If the table has no rows, ldFechaPago keeps its default Date
                ' value.
                ldFechaPago = CDate(drPolizaNomina.Item("fecha"))
                ' Text values go through TextoSql and numeric ones through NumeroSql. For example,
                ' an account written CTA'1 becomes 'CTA''1' in the SQL text, and a null cargo
                ' becomes the literal NULL.
                lcStrs = "INSERT INTO " & lcNomArchDst & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) VALUES('" & drPolizaNomina.Item("fecha") & "','" & TextoSql(drPolizaNomina.Item("cuenta")) & "'," & NumeroSql(drPolizaNomina.Item("cargo")) & "," & NumeroSql(drPolizaNomina.Item("credito")) & ",'" & TextoSql(drPolizaNomina.Item("CLAVE_CENTRO")) & "','" & TextoSql(drPolizaNomina.Item("diario")) & "','" & TextoSql(drPolizaNomina.Item("descripcion")) & "'," & NumeroSql(drPolizaNomina.Item("referencia_n")) & ")"
                '
                lcmdOledb.CommandText = lcStrs
                lcmdOledb.ExecuteNonQuery()
            Next
            ' Actualiza fecha de pago
            lcStrs = "UPDATE " & lcNomArchDst & " SET fhapago='" & ldFechaPago & "' WHERE (refern>0)"
            lcmdOledb.CommandText = lcStrs
            lcmdOledb.ExecuteNonQuery()
            '
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaRSA : " & ex.Message)
        Finally
            lconOledb.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Turns a value into SQL text content for use between single quotes. Nothing or DBNull becomes
    ''' an empty string, and each single quote is doubled so the literal stays closed.
    ''' </summary>
    Private Function TextoSql(ByVal Valor As Object) As String
        If Valor Is Nothing OrElse IsDBNull(Valor) Then Return ""
        Return CStr(Valor).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the value as unquoted SQL text. Nothing or DBNull becomes the keyword NULL, so the
    ''' column receives a null instead of a zero.
    ''' </summary>
    Private Function NumeroSql(ByVal Valor As Object) As String
        If Valor Is Nothing OrElse IsDBNull(Valor) Then Return "NULL"
        Return CStr(Valor)
    End Function
    ''' <summary>
    ''' Runs sp_CLS_CONTABILIDAD_GetPolizaNominaRSA_ with the policy type, period, date range,
    ''' branch filter, commission and inactive flag, and returns the filled table. On an exception
    ''' it shows the procedure name and returns Nothing.
    ''' </summary>
    Private Function GetPolizaNominaRSA(TipoPoliza As Integer, ClavePeriodo As String, FechaInicial As Date, FechaFinal As Date, filtroSucursal As String, Comision As Double, Inactivos As String) As DataTable

        Dim SqlConnection As SqlClient.SqlConnection
        Dim sqlCommand As SqlClient.SqlCommand
        Dim adapter As SqlClient.SqlDataAdapter
        Dim Table As New DataTable
        Try
            SqlConnection = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            SqlConnection.Open()
            sqlCommand = New SqlClient.SqlCommand

            sqlCommand.Connection = SqlConnection
            sqlCommand.CommandTimeout = 30000
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaRSA_"
            sqlCommand.Parameters.Add("@TIPOPOLIZA", TipoPoliza)
            sqlCommand.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            sqlCommand.Parameters.Add("@fecha_i", FechaInicial)
            sqlCommand.Parameters.Add("@fecha_f", FechaFinal)
            sqlCommand.Parameters.Add("@filtroSucursal", filtroSucursal)
            sqlCommand.Parameters.Add("@Comision", Comision)
            sqlCommand.Parameters.Add("@INACTIVOS", Inactivos)

            adapter = New SqlClient.SqlDataAdapter(sqlCommand)
            adapter.Fill(Table)

            ' Return Table hands back the reference first; the Finally block that follows disposes
            ' the command, adapter and connection and also calls Dispose on this same table.
            Return Table


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("sp_CLS_CONTABILIDAD_GetPolizaNominaRSA_ : " & ex.Message)
        Finally
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
            Table.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
            If SqlConnection IsNot Nothing Then SqlConnection.Dispose()
        End Try
    End Function
#End Region

#Region "Contabilidad Finiquitos RSA"

    ''' <summary>
    ''' Runs the same stored procedure with the same two date parameters as
    ''' GeneraPolizaFiniquitosZenraNor, so for a given range both functions return the same rows. On
    ''' an exception it returns Nothing after showing a message box.
    ''' </summary>
    Public Function GeneraPolizaFiniquitosRSA(interfase As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String) As DataTable
        ' Contabilidad RSA.
        ' Llena con datos de finiquitos la tabla de contabilidad para proceder a su integración al archivo DOT
        '
        Dim lconOledb As OleDbConnection
        Dim SqlConnection As SqlClient.SqlConnection
        Dim sqlCommand As SqlClient.SqlCommand
        Dim adapter As SqlClient.SqlDataAdapter
        Dim Table As New DataTable
        Try
            SqlConnection = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            SqlConnection.Open()
            '
            sqlCommand = New SqlClient.SqlCommand
            ' Genera la contabilidad para enviar a OnBase_DOt.
            sqlCommand.Connection = SqlConnection
            sqlCommand.CommandTimeout = 30000
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.CommandText = "sp_PRO_InterfaseSinfFiniquitosFile_"
            sqlCommand.Parameters.Add("@fecha_i", FechaInicio)
            sqlCommand.Parameters.Add("@fecha_f", FechaFin)
            adapter = New SqlClient.SqlDataAdapter(sqlCommand)
            adapter.Fill(Table)
            GeneraPolizaFiniquitosRSA = Table
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaToSinfFiniquitosDbf : " & ex.Message)
        Finally
            If lconOledb IsNot Nothing Then lconOledb.Close()
            SqlConnection.Close()
        End Try

    End Function

#End Region

#Region "Contabilidad Poliza Brisavan Cancun"

    ''' <summary>
    ''' Writes a fixed-width text file named nomina.txt into the folder taken from FileName. Rows
    ''' come from the payroll or the settlement query, chosen by TipoPoliza. WithNomina and
    ''' WithProvisiones control which origen groups are written: payroll rows first, then provision
    ''' rows.
    ''' </summary>
    Private Sub GeneraPolizaBrisavanCancun(TipoPoliza As PolizaContableType, ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, WithNomina As Boolean, WithProvisiones As Boolean, CveEmpresa As String)
        '
        '   BRISAVAN CABCUN
        '
        Dim lcStrs As String
        Dim lcPath As String
        Dim lcFileNameFin As String
        Dim lcRegistroPoliza As String
        Dim ldFechaPago As Date
        Dim lcCuentaContable As String
        Dim lnCargos As Double
        Dim lnCreditos As Double
        Dim lcDepto As String
        Dim lcOrigen As String
        Dim lcDescrip As String
        ' establecemos la conexión
        '
        Dim lcFiltroNomina As String
        Dim lcFiltroProvision As String

        Dim lcTable As DataTable
        Dim lcTableFilter As DataTable

        Dim lcDataRows() As DataRow
        Dim drData As DataRow
        Dim lcFlujo As StreamWriter
        Try
            '
            lcPath = mod_path_(FileName)
            lcFileNameFin = lcPath & "nomina.txt"
            ' Creamos el texto donde se almacenare el archivo
            Dim lcFileStream As New FileStream(lcFileNameFin, FileMode.Create)
            lcFlujo = New StreamWriter(lcFileStream, System.Text.Encoding.ASCII)
            '
            ' Obtiene totales de Nomina o Finiquitos Brisavan Cancun
            '
            Select Case TipoPoliza
                Case PolizaContableType.vbNominaActual
                    lcTable = GetPolizaNominaBrisavanCancun(ClavePeriodo, FechaInicio, FechaFin)
                    lcFiltroNomina = "origen='N'"
                    lcFiltroProvision = "origen='NP'"
                Case PolizaContableType.vbFiniquito
                    lcTable = GetPolizaFiniquitosBrisavanCancun(ClavePeriodo, FechaInicio, FechaFin)
                    lcFiltroNomina = "origen='F'"
                    lcFiltroProvision = "origen='FP'"
            End Select
            ' Clone copies only the schema. The selected rows are then imported into it, so
            ' lcTableFilter holds payroll rows before provision rows, and it stays empty if both
            ' flags are False.
            lcTableFilter = lcTable.Clone

            If WithNomina Then
                lcDataRows = lcTable.Select(lcFiltroNomina)
                For Each drData In lcDataRows
                    lcTableFilter.ImportRow(drData)
                Next
            End If

            If WithProvisiones Then
                lcDataRows = lcTable.Select(lcFiltroProvision)
                For Each drData In lcDataRows
                    lcTableFilter.ImportRow(drData)
                Next
            End If
            '
            ' Grabamos el registro de la póliza
            For Each drData In lcTableFilter.Rows
                lcRegistroPoliza = ""
                ' IIf evaluates both branches before choosing, which works here because reading
                ' the item never fails for an existing column. Null values fall back to today's
                ' date, an empty account, zero amounts, an empty department and origin N.
                ldFechaPago = CType(IIf(Not IsDBNull(drData.Item("fecha")), drData.Item("fecha"), Date.Now.Date), Date)
                lcCuentaContable = CType(IIf(Not IsDBNull(drData.Item("cuenta")), drData.Item("cuenta"), ""), String)
                lnCargos = CDbl(IIf(Not IsDBNull(drData.Item("cargo")), drData.Item("cargo"), 0))
                lnCreditos = CType(IIf(Not IsDBNull(drData.Item("credito")), drData.Item("credito"), 0), Double)
                lcDepto = CType(IIf(Not IsDBNull(drData.Item("CLAVE_CENTRO")), drData.Item("CLAVE_CENTRO"), ""), String)
                lcOrigen = CType(IIf(Not IsDBNull(drData.Item("diario")), drData.Item("diario"), "N"), String)
                lcDescrip = CType(IIf(Not IsDBNull(drData.Item("descripcion")), drData.Item("descripcion"), ""), String)
                '
                lcRegistroPoliza = lcRegistroPoliza & Format(ldFechaPago, "yyyyMMdd")
                ' Each line starts with the date as yyyyMMdd, followed by the account in an
                ' 8-character field.
                lcRegistroPoliza = lcRegistroPoliza & FillStringRigth(lcCuentaContable, " "c, 8)
                ' Accounts starting with 232, 036042, 114201 or 234013 get special treatment. For
                ' example, 23201500 with a charge of 150 becomes -150 and loses its department.
                ' 23254700 keeps its charge of 150 but loses its department. 11420100 with a
                ' charge of 80 becomes -80 and keeps its department.
                If Mid(lcCuentaContable, 1, 3) = "232" _
                    Or Mid(lcCuentaContable, 1, 6) = "036042" _
                    Or Mid(lcCuentaContable, 1, 6) = "114201" _
                    Or Mid(lcCuentaContable, 1, 6) = "234013" Then
                    ' "232547","232524","232521"
                    If Mid(lcCuentaContable, 1, 6) <> "232547" And Mid(lcCuentaContable, 1, 6) <> "232524" And Mid(lcCuentaContable, 1, 6) <> "232521" Then
                        lnCargos *= -1
                    End If
                    If Mid(lcCuentaContable, 1, 6) <> "036042" And Mid(lcCuentaContable, 1, 6) <> "114201" Then
                        lcDepto = ""
                    End If
                End If
                ' Charges are formatted with two decimals, so 1234.5 gives 1234.50 in a
                ' 15-character field. A zero charge would give an empty field, but such lines are
                ' never written.
                lcRegistroPoliza = lcRegistroPoliza & FillStringLeft(CStr(IIf(lnCargos <> 0, Format(lnCargos, "#######0.00"), "")), " "c, 15)
                ' Credits use the same 15-character field, but a zero credit prints as 0.00
                ' instead of blank.
                lcRegistroPoliza = lcRegistroPoliza & FillStringLeft(CStr(IIf(lnCreditos <> 0, Format(lnCreditos, "#######0.00"), "0.00")), " "c, 15)
                ' After the amounts come a 4-character department, the origin, 5 blanks, a literal
                ' 0, 7 blanks, one space and the trimmed description.
                lcRegistroPoliza = lcRegistroPoliza & FillStringRigth(lcDepto, " "c, 4)
                lcRegistroPoliza = lcRegistroPoliza & lcOrigen
                lcRegistroPoliza = lcRegistroPoliza & FillStringRigth("", " "c, 5)
                lcRegistroPoliza = lcRegistroPoliza & "0"
                lcRegistroPoliza = lcRegistroPoliza & FillStringRigth("", " "c, 7)
                lcRegistroPoliza = lcRegistroPoliza & " " & lcDescrip.Trim
                ' Grabamos registro
                If lnCargos <> 0 Then lcFlujo.WriteLine(lcRegistroPoliza)
            Next
            ' The writer is closed here so the file is complete on the normal path. Calling Close
            ' again in Finally has no further effect.
            lcFlujo.Close()
        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaBrisavanCancun : " & ex.Message)
        Finally
            If lcFlujo IsNot Nothing Then lcFlujo.Close()
            If lcTable IsNot Nothing Then lcTable.Dispose()
            If lcTableFilter IsNot Nothing Then lcTableFilter.Dispose()
        End Try

    End Sub
    Private Function GetPolizaNominaBrisavanCancun(ClavePeriodo As String, FechaInicial As Date, FechaFinal As Date) As DataTable

        Dim Table As New DataTable
        Dim SqlConnection As SqlClient.SqlConnection
        Dim sqlCommand As SqlClient.SqlCommand
        Dim adapter As SqlClient.SqlDataAdapter
        Try

            SqlConnection = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            SqlConnection.Open()
            sqlCommand = New SqlClient.SqlCommand

            sqlCommand.Connection = SqlConnection
            sqlCommand.CommandTimeout = 30000
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaBrisavanCc_"
            sqlCommand.Parameters.Add("@TIPO_NOMINA", "2")
            sqlCommand.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            sqlCommand.Parameters.Add("@fecha_i", FechaInicial)
            sqlCommand.Parameters.Add("@fecha_f", FechaFinal)

            adapter = New SqlClient.SqlDataAdapter(sqlCommand)

            adapter.Fill(Table)

            Return Table

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaBrisavanCancun : " & ex.Message)
        Finally
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
            Table.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
            If SqlConnection IsNot Nothing Then SqlConnection.Dispose()
        End Try
    End Function

    Private Function GetPolizaFiniquitosBrisavanCancun(ClavePeriodo As String, FechaInicial As Date, FechaFinal As Date) As DataTable

        Dim Table As New DataTable
        Dim SqlConnection As SqlClient.SqlConnection
        Dim sqlCommand As SqlClient.SqlCommand
        Dim adapter As SqlClient.SqlDataAdapter
        Try
            SqlConnection = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            SqlConnection.Open()
            sqlCommand = New SqlClient.SqlCommand

            sqlCommand.Connection = SqlConnection
            sqlCommand.CommandTimeout = 30000
            sqlCommand.CommandType = CommandType.StoredProcedure
            sqlCommand.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosBrisavanCc_"
            sqlCommand.Parameters.Add("@TIPO_NOMINA", "")
            sqlCommand.Parameters.Add("@CLAVE_PERIODO", "")
            sqlCommand.Parameters.Add("@fecha_i", FechaInicial)
            sqlCommand.Parameters.Add("@fecha_f", FechaFinal)

            adapter = New SqlClient.SqlDataAdapter(sqlCommand)

            adapter.Fill(Table)

            Return Table

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosBrisavanCancun : " & ex.Message)
        Finally
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
            Table.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
            If SqlConnection IsNot Nothing Then SqlConnection.Dispose()
        End Try
    End Function


#End Region

#Region "Contabilidad Intersindical DALVOBEX"
    ''' <summary>
    ''' Follows the same template-copy, insert and fhapago-update sequence as GeneraPolizaRSA, but
    ''' uses rows from GetPolizaNominaDALVOBEX and builds the values inline. WithNomina,
    ''' WithProvisiones, TipoPoliza and CveEmpresa are not read here.
    ''' </summary>
    Public Sub GeneraPolizaDALVOBEX(TipoPoliza As PolizaContableType, ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, WithNomina As Boolean, WithProvisiones As Boolean, CveEmpresa As String)

        Dim lcStrs As String
        Dim lcPath As String
        Dim lcNomArchOrg As String
        Dim lcNomArchDst As String
        Dim ldFechaPago As Date
        ' establecemos la conexión
        '
        Dim lconOledb As OleDbConnection
        Dim lcmdOledb As OleDbCommand
        '
        ' Obtiene totales de Nomina o Finiquitos RSA
        '
        Dim DtPolizaNomina As DataTable = New DataTable
        Dim drPolizaNomina As DataRow
        '
        Dim lcCont As Integer
        Dim lcTrabajador As String
        Dim lcCuenta, lcDescrip, lcCentro As String
        Try
            '
            lcPath = mod_path_(FileName)
            lcNomArchDst = "ENL_OK"
            lcNomArchOrg = "ENL_OK_00"
            '
            lcStrs = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lcPath & ";Extended Properties=dBASE IV;User ID=Admin;Password=;"
            lconOledb = New OleDbConnection(lcStrs)

            ' Abrimos la conexión
            lconOledb.Open()

            If File.Exists(lcPath & lcNomArchOrg & ".dbf") = True Then
                Try
                    File.Copy((lcPath & lcNomArchOrg & ".dbf"), (lcPath & "\" & lcNomArchDst & ".dbf"), True)
                Catch ex As Exception
                    MessageBox.Show("El archivo (" & lcPath & lcNomArchDst & ".dbf" & ") se encuetra ocupado.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End Try
            Else
                MessageBox.Show("El archivo (" & lcPath & lcNomArchOrg & ".dbf" & ") se encuetra ocupado o no existe.", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            '
            DtPolizaNomina = GetPolizaNominaDALVOBEX(ClavePeriodo, FechaInicio, FechaFin)
            ' Grabamos el registro de la póliza
            lcmdOledb = New OleDbCommand
            lcmdOledb.Connection = lconOledb
            lcmdOledb.CommandType = CommandType.Text
            ' lcCont counts rows from 1 as they are processed. Together with lcTrabajador it
            ' identifies, in the error message, the row being handled when an exception occurred.
            lcCont = 0
            For Each drPolizaNomina In DtPolizaNomina.Rows
                lcCont += 1
                ' CLAVE_TRABAJADOR is read only so the error message can name the worker; it is
                ' not inserted.
                lcTrabajador = CStr(drPolizaNomina.Item("CLAVE_TRABAJADOR"))
                ldFechaPago = CDate(drPolizaNomina.Item("fecha"))
                ' Account, description and cost center map DBNull to an empty string and are
                ' trimmed in the INSERT. The description alone also has its single quotes doubled.
                lcCuenta = CStr(IIf(Not IsDBNull(drPolizaNomina.Item("cuenta")), drPolizaNomina.Item("cuenta"), ""))
                lcDescrip = CStr(IIf(Not IsDBNull(drPolizaNomina.Item("descripcion")), drPolizaNomina.Item("descripcion"), ""))
                lcCentro = CStr(IIf(Not IsDBNull(drPolizaNomina.Item("CLAVE_CENTRO")), drPolizaNomina.Item("CLAVE_CENTRO"), ""))

                ' cargo, credito, diario and referencia_n are concatenated using their default
                ' string form, without passing through TextoSql or NumeroSql. fecha is quoted as
                ' it comes, just as in GeneraPolizaRSA.
                lcStrs = "INSERT INTO " & lcNomArchDst & "(fecha,cuenta,cargos,creditos,depto,origen,referc,refern) VALUES('" _
                        & drPolizaNomina.Item("fecha") & "','" _
                        & lcCuenta.Trim & "'," _
                        & drPolizaNomina.Item("cargo") & "," _
                        & drPolizaNomina.Item("credito") & ",'" _
                        & lcCentro.Trim & "','" _
                        & drPolizaNomina.Item("diario") & "','" _
                        & lcDescrip.Trim.Replace("'", "''") & "'," _
                        & drPolizaNomina.Item("referencia_n") & ")"
                '
                lcmdOledb.CommandText = lcStrs
                lcmdOledb.ExecuteNonQuery()
            Next
            ' Actualiza fecha de pago
            lcStrs = "UPDATE " & lcNomArchDst & " SET fhapago='" & ldFechaPago & "' WHERE (refern>0)"
            lcmdOledb.CommandText = lcStrs
            lcmdOledb.ExecuteNonQuery()
            '
        Catch ex As Exception
            ' The message adds the row counter and worker key, for example "** 12 -> Trab : …", to
            ' point to the row where processing stopped.
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaDALVOBEX : " & ex.Message & " ** " & CStr(lcCont) & " -> Trab : " & lcTrabajador)
        Finally
            lconOledb.Close()
        End Try

    End Sub
    ' GetPolizaNominaDALVOBEX está dos veces con la misma firma; se compila la de CLS_CONTABILIDADb.4.vb.
#If False Then
    Private Function GetPolizaNominaDALVOBEX(ClavePeriodo As String, FechaInicial As Date, FechaFinal As Date) As DataTable

        Dim Table As New DataTable
        Dim SqlConnection As SqlClient.SqlConnection
        Dim sqlCommand As SqlClient.SqlCommand
        Dim adapter As SqlClient.SqlDataAdapter
        Try

            SqlConnection = New SqlClient.SqlConnection(gCONFIG.SystemConnectionString)
            SqlConnection.Open()
            sqlCommand = New SqlClient.SqlCommand

            sqlCommand.Connection = SqlConnection
            sqlCommand.CommandTimeout = 30000
            sqlCommand.CommandType = CommandType.StoredProcedure
            ' Takes only the period and date range, with no policy type, branch or commission
            ' parameters, and returns the filled table or Nothing after a message box.
            sqlCommand.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaDalvobex_"
            sqlCommand.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            sqlCommand.Parameters.Add("@fecha_i", FechaInicial)
            sqlCommand.Parameters.Add("@fecha_f", FechaFinal)

            adapter = New SqlClient.SqlDataAdapter(sqlCommand)

            adapter.Fill(Table)

            Return Table

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaDALVOBEX : " & ex.Message)
        Finally
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
            If sqlCommand IsNot Nothing Then sqlCommand.Dispose()
            Table.Dispose()
            If adapter IsNot Nothing Then adapter.Dispose()
            If SqlConnection IsNot Nothing Then SqlConnection.Dispose()
        End Try
    End Function
#End If
#End Region

End Class

End Namespace
