' Builds payroll journal-entry text files in two export layouts from stored-procedure results.
' GeneraPolizaOccidental calls GetPolizaNominaOccidental, takes the header values from the first
' returned row and writes a fixed-width ASCII file: one H record, then one L record per row. It
' then opens that file. GeneraPolizaGardazo calls GetPolizaNominaGardazo and writes a
' pipe-delimited nomina.txt: one column-title line, then one line per row. Each query function
' opens its own connection from gCONFIG.SystemConnectionString and fills a DataTable; on failure
' it shows a message box and returns Nothing instead of throwing.
Imports CONTABILIDAD.ZALBENO.MOD_GENERAL
Imports System.Data.SqlClient
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.PROCNASA
Imports System.IO
Imports System.Text


Namespace ZALBENO.CONTABILIDAD
Partial Public Class CLS_CONTABILIDADb

    ''' <summary>
    ''' Writes the fixed-width payroll entry for the selected company and payroll type. Only
    ''' ClavePeriodo, the two dates, FileName, CveEmpresa and CveTipoNomina affect the output. Any
    ''' failure is caught and shown in a message box, so callers get no exception.
    ''' </summary>
    Private Sub GeneraPolizaOccidental(ByVal TipoPoliza As PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, ByVal Comision As Double, ByVal Inactivos As String, ByVal CveEmpresa As String, ByVal CveTipoNomina As String)

        Dim dtPoliza As DataTable
        Dim row As DataRow
        Dim fecha As Date
        Dim NumReg As Integer
        Dim SumCargos As Double, SumAbonos As Double
        Dim strPath As String, strFile As String, TextLine As String
        Dim fs As FileStream
        Dim sw As StreamWriter

        Try


            strPath = mod_path_(FileName)


            ' If the query fails this is Nothing, and if it returns no rows Rows(0) throws. Either
            ' way control jumps to the Catch and no file is created.
            dtPoliza = GetPolizaNominaOccidental(ClavePeriodo, FechaInicio, FechaFin, CveEmpresa.Trim, CveTipoNomina.Trim)

            ' The date, record count, totals and unit come from the first row only. They feed both
            ' the header record and the file name.
            fecha = CType(dtPoliza.Rows(0).Item("fecha"), Date)
            NumReg = CType(dtPoliza.Rows(0).Item("NUMREG"), Integer)
            SumCargos = CType(dtPoliza.Rows(0).Item("SUMA_CARGOS"), Double)
            SumAbonos = CType(dtPoliza.Rows(0).Item("SUMA_CREDITOS"), Double)
            Dim STRUNIDAD As String

            STRUNIDAD = dtPoliza.Rows(0).Item("UNIDAD")

            ' UNIDAD is split at its first hyphen. For "ABCDE-12345X" the company part is "ABCDE"
            ' and the cost-centre part is "12345".
            Dim NOMBRE_EMPRESA As String = Mid(STRUNIDAD, 1, 5)

            NOMBRE_EMPRESA = FillStringRigth(NOMBRE_EMPRESA, " ", 5)

            ' When UNIDAD has no hyphen, InStr returns 0, the start position becomes 1, and the
            ' cost centre repeats the company's first five characters.
            Dim CENTRO_COSTOS As String = Mid(STRUNIDAD, InStr(STRUNIDAD, "-") + 1, 5)
            CENTRO_COSTOS = FillStringRigth(CENTRO_COSTOS, " ", 5)

            ' The name is path + company + six-digit yyMMdd date + "001.txt". FileMode.Create
            ' overwrites an existing file of the same name.
            strFile = strPath + NOMBRE_EMPRESA + Format(fecha, "yyMMdd") + "001.txt"
            fs = New FileStream(strFile, FileMode.Create)
            ' With ASCII encoding, any non-ASCII character in descriptions or codes is written as
            ' "?".
            sw = New StreamWriter(fs, System.Text.Encoding.ASCII)


            ' Requested widths for the header are: H(1), company(5), "NEXT      "(10), MMddyyyy
            ' date(8), "NOM"(3), count(6), "MXN"(3), debit total(28), credit total(28). These
            ' fixed parts come to 92 characters.
            TextLine = "H"

            TextLine = TextLine & NOMBRE_EMPRESA
            TextLine = TextLine & "NEXT      "

            TextLine = TextLine & Format(fecha, "MMddyyyy")
            TextLine = TextLine & "NOM"
            TextLine = TextLine & FillStringLeft(NumReg.ToString().Trim(), "0", 6)
            TextLine = TextLine & "MXN"
            ' The totals are formatted with two decimals and passed to FillStringLeft with "0" and
            ' width 28. For example, 1234.5 becomes "1234.50" before the fill.
            TextLine = TextLine & FillStringLeft(Format(SumCargos, "0.00"), "0", 28)
            TextLine = TextLine & FillStringLeft(Format(SumAbonos, "0.00"), "0", 28)
            ' The description is requested 300 wide, but the cut below keeps 346 characters, so
            ' only 254 of those 300 can remain.
            TextLine = TextLine & FillStringRigth("ASIENTO NOMINAS", " ", 300)
            TextLine = Mid(TextLine, 1, 346)

            sw.WriteLine(TextLine)

            Dim CLAVE_CUENTA As String
            Dim CLAVE_CUENTA_1 As String
            Dim CLAVE_CUENTA_2 As String

            Dim DEPARTAMENTO As String

            Dim AUXILIAR_1 As String

            Dim AUXILIAR_2 As String

            Dim CLASIFICADOR As String

            Dim SUBCLASIFICADOR As String

            Dim CARGO As Double
            Dim ABONO As Double
            Dim IMPORTE As Double
            Dim tipo As String

            Dim DESCRIPCION As String

            For Each row In dtPoliza.Rows

                ' IIf evaluates both branches, so row.Item is read either way. DBNull becomes ""
                ' and the result is converted implicitly to String.
                CLAVE_CUENTA = IIf(Not IsDBNull(row.Item("cuenta")), row.Item("cuenta"), "")
                ' The account is split at its first hyphen. For "600100-2030", part 1 is "600100"
                ' and part 2 is "2030". Part 2 is taken up to 10 characters after the hyphen, then
                ' cut to 6.
                CLAVE_CUENTA_1 = Mid(CLAVE_CUENTA, 1, 6)
                CLAVE_CUENTA_1 = FillStringRigth(CLAVE_CUENTA_1, " ", 6)

                ' With no hyphen in the account, part 2 starts at position 1 and duplicates part
                ' 1.
                CLAVE_CUENTA_2 = Mid(CLAVE_CUENTA, InStr(CLAVE_CUENTA, "-") + 1, 10)
                CLAVE_CUENTA_2 = Mid(CLAVE_CUENTA_2, 1, 6)
                CLAVE_CUENTA_2 = FillStringRigth(CLAVE_CUENTA_2, " ", 6)

                DEPARTAMENTO = IIf(Not IsDBNull(row.Item("CLAVE_DEPTO")), row.Item("CLAVE_DEPTO"), "")
                DEPARTAMENTO = Mid(DEPARTAMENTO, 1, 5)
                DEPARTAMENTO = FillStringRigth(DEPARTAMENTO, " ", 5)

                AUXILIAR_1 = IIf(Not IsDBNull(row.Item("AUXILIAR1")), row.Item("AUXILIAR1"), "")
                AUXILIAR_1 = Mid(AUXILIAR_1, 1, 5)
                AUXILIAR_1 = FillStringRigth(AUXILIAR_1, " ", 5)

                AUXILIAR_2 = IIf(Not IsDBNull(row.Item("AUXILIAR2")), row.Item("AUXILIAR2"), "")
                AUXILIAR_2 = Mid(AUXILIAR_2, 1, 5)
                AUXILIAR_2 = FillStringRigth(AUXILIAR_2, " ", 5)

                ' The classifier and sub-classifier are always empty, so the fill calls alone
                ' produce their 4 and 3 character slots.
                CLASIFICADOR = ""
                CLASIFICADOR = Mid(CLASIFICADOR, 1, 4)
                CLASIFICADOR = FillStringRigth(CLASIFICADOR, " ", 4)

                SUBCLASIFICADOR = ""
                SUBCLASIFICADOR = Mid(SUBCLASIFICADOR, 1, 3)
                SUBCLASIFICADOR = FillStringRigth(SUBCLASIFICADOR, " ", 3)


                ' A null charge or credit counts as 0.
                CARGO = IIf(Not IsDBNull(row.Item("cargo")), row.Item("cargo"), 0)
                ABONO = IIf(Not IsDBNull(row.Item("credito")), row.Item("credito"), 0)

                ' Only a non-zero charge with a zero credit makes a debit ("D"). Every other
                ' combination, including both zero or both non-zero, is written as a credit ("C")
                ' of the credit amount.
                If CARGO <> 0 And ABONO = 0 Then
                    IMPORTE = CARGO
                    tipo = "D"
                Else
                    IMPORTE = ABONO
                    tipo = "C"
                End If

                ' Negative amounts are written as positive with the side flipped. A charge of -150
                ' with no credit becomes 150 with tipo "C".
                If IMPORTE < 0 Then
                    IMPORTE = IMPORTE * -1
                    tipo = IIf(tipo = "D", "C", "D")
                End If

                DESCRIPCION = IIf(Not IsDBNull(row.Item("CONCEPTO_DESC")), row.Item("CONCEPTO_DESC"), "")
                DESCRIPCION = Mid(DESCRIPCION, 1, 30)
                DESCRIPCION = FillStringRigth(DESCRIPCION, " ", 30)

                ' Requested detail widths are: L(1), company(5), account part 1(6), cost
                ' centre(5), department(5), account part 2(6), two auxiliaries(5 each),
                ' classifier(4), sub-classifier(3), side(1), then "MXN" plus a 28-wide amount
                ' twice, then description(30). That totals 138.
                TextLine = "L"
                TextLine = TextLine & NOMBRE_EMPRESA

                TextLine = TextLine & CLAVE_CUENTA_1
                TextLine = TextLine & CENTRO_COSTOS

                TextLine = TextLine & DEPARTAMENTO
                TextLine = TextLine & CLAVE_CUENTA_2

                TextLine = TextLine & AUXILIAR_1
                TextLine = TextLine & AUXILIAR_2

                TextLine = TextLine & CLASIFICADOR     '' LO QUIEREN EN BLANCO
                TextLine = TextLine & SUBCLASIFICADOR  '' LO QUIEREN EN BLANCO

                TextLine = TextLine & tipo
                TextLine = TextLine & "MXN"
                ' The same amount is written twice, each time after its own "MXN" currency code.
                TextLine = TextLine & FillStringLeft(Format(IMPORTE, "0.00"), "0", 28)
                TextLine = TextLine & "MXN"
                TextLine = TextLine & FillStringLeft(Format(IMPORTE, "0.00"), "0", 28)
                TextLine = TextLine & DESCRIPCION
                ' Cutting to 138 matches the requested widths exactly. Characters beyond that are
                ' dropped if a fill call returns something longer.
                TextLine = Mid(TextLine, 1, 138)
                sw.WriteLine(TextLine)
            Next


            ' The writer has to be closed before Process.Start, so the file is flushed and
            ' complete when the shell opens it.
            sw.Close()

            ' Opens the file with whatever program the shell associates with .txt.
            Process.Start(strFile)   ''(abre en el bloc de notas)

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaOccidental : " & ex.Message)
        Finally
            ' Runs whether or not the file was written. dtPoliza is Nothing when the query
            ' returned Nothing.
            If dtPoliza IsNot Nothing Then dtPoliza.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the Occidental payroll procedure, filtered by payroll type, period, date range and
    ''' company. Payroll type and company are trimmed before sending.
    ''' </summary>
    Private Function GetPolizaNominaOccidental(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal CveEmpresa As String, ByVal CveTipoNomina As String) As DataTable
        Dim dt As New DataTable
        Dim da As SqlClient.SqlDataAdapter
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.SystemConnectionString)

            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            ' CommandTimeout is in seconds, so a long-running procedure is allowed to continue for
            ' hours.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaOccidental_"


            cmd.Parameters.Add("@CLAVE_TIPONOMINA", CveTipoNomina.Trim())
            cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmd.Parameters.Add("@fecha_i", FechaInicial)
            cmd.Parameters.Add("@fecha_f", FechaFinal)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim())
            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            ' The table is assigned only after Fill succeeds. On any exception the function result
            ' keeps its default of Nothing.
            GetPolizaNominaOccidental = dt

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaOccidental : " & ex.Message)
        Finally
            ' The connection is closed and disposed on every path, including after Fill has
            ' already run.
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Calls the same finiquitos procedure as GetPolizaFiniquitosGardazo. It sends empty strings
    ''' for payroll type and period, so only the two dates vary between calls.
    ''' </summary>
    Private Function GetPolizaFiniquitosOccidental(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim dt As New DataTable
        Dim da As SqlClient.SqlDataAdapter
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.SystemConnectionString)

            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosDalbebexVta_"

            cmd.Parameters.Add("@TIPO_NOMINA", "")
            cmd.Parameters.Add("@CLAVE_PERIODO", "")
            cmd.Parameters.Add("@fecha_i", FechaInicial)
            cmd.Parameters.Add("@fecha_f", FechaFinal)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            ' Left as Nothing when an exception occurs, because the error goes to a message box
            ' instead of being rethrown.
            GetPolizaFiniquitosOccidental = dt

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosOccidental : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes the Gardazo payroll entry as pipe-delimited text. The file is created before the
    ''' query runs, so it exists even if the query or the row loop fails.
    ''' </summary>
    Private Sub GeneraPolizaGardazo(ByVal TipoPoliza As PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As Date, ByVal FechaFin As Date, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, ByVal Comision As Double, ByVal Inactivos As String, ByVal CveEmpresa As String)

        Dim strPath As String, strFile As String
        Dim fs As FileStream
        Dim sw As StreamWriter
        Dim Registro As String
        Dim dtPoliza As DataTable
        Dim row As DataRow
        Dim fecha As String
        Dim tipodoc As String
        Dim numdoc As String
        Dim cuenta As String
        Dim tipoprocedencia As String
        Dim codigoprocedencia As String
        Dim descripcion As String
        Dim CLAVEDEPTO As String
        Dim debe As Double
        Dim haber As Double
        Dim CLAVECENTRO As String
        Dim tipoiva As String
        Dim grupocontableneg As String
        Dim grupocontablepro As String
        Dim saldo As String
        Dim numdocext As String
        Dim importedivisa As String
        Dim tipocontrap As String
        Dim cuentacontrap As String
        Dim idusuario As String
        Dim codorigen As String
        Dim codauditor As String
        Dim aftipomov As String
        Dim afnummov As String
        Dim nummov As String
        Dim nummovvalor As String
        Dim numasiento As String

        Try
            strPath = mod_path_(FileName)

            ' The name is fixed as "nomina.txt" under the resolved path, so each run overwrites
            ' the previous file.
            strFile = strPath + "nomina" + ".txt"
            fs = New FileStream(strFile, FileMode.Create)
            sw = New StreamWriter(fs, System.Text.Encoding.ASCII)

            ' TipoPoliza is passed to an Integer parameter, which converts the enum to its
            ' underlying number.
            dtPoliza = GetPolizaNominaGardazo(TipoPoliza, ClavePeriodo, FechaInicio, FechaFin, filtroSucursal, Comision, Inactivos)

            ' The title line lists 27 column names, each followed by "|", including a trailing
            ' pipe. Each data line below writes 27 values in the same order.
            Registro = "Fecha registro|Tipo documento|No documento|No cuenta|Tipo procedencia mov.|"
            Registro = Registro + "Cod. procedencia mov.|Descripcion|Departamento Code|Importe debe|Importe haber|"
            Registro = Registro + "Programa Code|Tipo IVA|Grupo contable negocio|Grupo contable producto|Saldo|"
            Registro = Registro + "No documento externo|Importe divisa-adicional|Tipo contrapartida|Cta. contrapartida|Id. usuario|"
            Registro = Registro + "Cod. origen|Cod. auditoria|A/F Tipo mov.|A/F No mov.|No mov.|"
            Registro = Registro + "No mov. valor|No asiento|"

            sw.WriteLine(Registro)

            For Each row In dtPoliza.Rows

                Registro = ""

                ' Every column maps DBNull to "" except debe and haber, which map DBNull to 0. The
                ' results are converted implicitly to String or Double.
                fecha = IIf(Not IsDBNull(row.Item("fecha_reg")), row.Item("fecha_reg"), "")
                tipodoc = IIf(Not IsDBNull(row.Item("tipodoc")), row.Item("tipodoc"), "")
                numdoc = IIf(Not IsDBNull(row.Item("numdoc")), row.Item("numdoc"), "")
                cuenta = IIf(Not IsDBNull(row.Item("cuenta")), row.Item("cuenta"), "")
                tipoprocedencia = IIf(Not IsDBNull(row.Item("tipoprocedencia")), row.Item("tipoprocedencia"), "")
                codigoprocedencia = IIf(Not IsDBNull(row.Item("codigoprocedencia")), row.Item("codigoprocedencia"), "")
                descripcion = IIf(Not IsDBNull(row.Item("descripcion")), row.Item("descripcion"), "")
                CLAVEDEPTO = IIf(Not IsDBNull(row.Item("CLAVE_DEPTO")), row.Item("CLAVE_DEPTO"), "")
                debe = IIf(Not IsDBNull(row.Item("debe")), row.Item("debe"), 0)
                haber = IIf(Not IsDBNull(row.Item("haber")), row.Item("haber"), 0)
                CLAVECENTRO = IIf(Not IsDBNull(row.Item("CLAVE_CENTRO")), row.Item("CLAVE_CENTRO"), "")
                tipoiva = IIf(Not IsDBNull(row.Item("tipoiva")), row.Item("tipoiva"), "")
                grupocontableneg = IIf(Not IsDBNull(row.Item("grupocontableneg")), row.Item("grupocontableneg"), "")
                grupocontablepro = IIf(Not IsDBNull(row.Item("grupocontablepro")), row.Item("grupocontablepro"), "")
                saldo = IIf(Not IsDBNull(row.Item("saldo")), row.Item("saldo"), "")
                numdocext = IIf(Not IsDBNull(row.Item("numdocext")), row.Item("numdocext"), "")
                importedivisa = IIf(Not IsDBNull(row.Item("importedivisa")), row.Item("importedivisa"), "")
                tipocontrap = IIf(Not IsDBNull(row.Item("tipocontrap")), row.Item("tipocontrap"), "")
                cuentacontrap = IIf(Not IsDBNull(row.Item("cuentacontrap")), row.Item("cuentacontrap"), "")
                idusuario = IIf(Not IsDBNull(row.Item("idusuario")), row.Item("idusuario"), "")
                codorigen = IIf(Not IsDBNull(row.Item("codorigen")), row.Item("codorigen"), "")
                codauditor = IIf(Not IsDBNull(row.Item("codauditor")), row.Item("codauditor"), "")
                aftipomov = IIf(Not IsDBNull(row.Item("aftipomov")), row.Item("aftipomov"), "")
                afnummov = IIf(Not IsDBNull(row.Item("afnummov")), row.Item("afnummov"), "")
                nummov = IIf(Not IsDBNull(row.Item("nummov")), row.Item("nummov"), "")
                nummovvalor = IIf(Not IsDBNull(row.Item("nummovvalor")), row.Item("nummovvalor"), "")
                numasiento = IIf(Not IsDBNull(row.Item("numasiento")), row.Item("numasiento"), "")

                ' Each text value is trimmed and followed by "|". The "Programa Code" column is
                ' filled from CLAVE_CENTRO.
                Registro = fecha.Trim() + "|"
                Registro = Registro + tipodoc.Trim() + "|"
                Registro = Registro + numdoc.Trim() + "|"
                Registro = Registro + cuenta.Trim() + "|"
                Registro = Registro + tipoprocedencia.Trim() + "|"
                Registro = Registro + codigoprocedencia.Trim() + "|"
                Registro = Registro + descripcion.Trim() + "|"
                Registro = Registro + CLAVEDEPTO.Trim() + "|"
                ' Double.ToString uses the current culture and no fixed decimals, so 1500.5 is
                ' written as "1500.5" and 1500 as "1500".
                Registro = Registro + debe.ToString().Trim() + "|"
                Registro = Registro + haber.ToString().Trim() + "|"
                Registro = Registro + CLAVECENTRO.Trim() + "|"
                Registro = Registro + tipoiva.Trim() + "|"
                Registro = Registro + grupocontableneg.Trim() + "|"
                Registro = Registro + grupocontablepro.Trim() + "|"
                Registro = Registro + saldo.Trim() + "|"
                Registro = Registro + numdocext.Trim() + "|"
                Registro = Registro + importedivisa.Trim() + "|"
                Registro = Registro + tipocontrap.Trim() + "|"
                Registro = Registro + cuentacontrap.Trim() + "|"
                Registro = Registro + idusuario.Trim() + "|"
                Registro = Registro + codorigen.Trim() + "|"
                Registro = Registro + codauditor.Trim() + "|"
                Registro = Registro + aftipomov.Trim() + "|"
                Registro = Registro + afnummov.Trim() + "|"
                Registro = Registro + nummov.Trim() + "|"
                Registro = Registro + nummovvalor.Trim() + "|"
                Registro = Registro + numasiento.Trim() + "|"

                sw.WriteLine(Registro)
            Next
            ' Closing here flushes all lines. The Finally block closes the writer again on every
            ' path.
            sw.Close()

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaGardazo : " & ex.Message)
        Finally
            ' Closing the StreamWriter also closes its FileStream, so fs is closed directly only
            ' when the writer was never created.
            If sw IsNot Nothing Then
                sw.Close()
            ElseIf fs IsNot Nothing Then
                fs.Close()
            End If
            ' dtPoliza is Nothing when the query failed before returning a table.
            If dtPoliza IsNot Nothing Then dtPoliza.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the Gardazo payroll procedure, passing policy type, period, date range, branch filter,
    ''' commission and the inactive flag straight through. No trimming is applied here.
    ''' </summary>
    Private Function GetPolizaNominaGardazo(ByVal TipoPoliza As Integer, ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date, ByVal filtroSucursal As String, ByVal Comision As Double, ByVal Inactivos As String) As DataTable
        Dim dt As New DataTable
        Dim da As SqlClient.SqlDataAdapter
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.SystemConnectionString)

            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            ' The timeout is in seconds, the same as in the other query functions.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaGardazo_"

            cmd.Parameters.Add("@TIPOPOLIZA", TipoPoliza)
            cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
            cmd.Parameters.Add("@fecha_i", FechaInicial)
            cmd.Parameters.Add("@fecha_f", FechaFinal)
            cmd.Parameters.Add("@filtroSucursal", filtroSucursal)
            cmd.Parameters.Add("@Comision", Comision)
            cmd.Parameters.Add("@INACTIVOS", Inactivos)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            ' Reached only if Fill completes. Otherwise the function returns Nothing and the
            ' caller's loop over rows fails into its own Catch.
            GetPolizaNominaGardazo = dt

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaGardazo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same procedure and parameters as GetPolizaFiniquitosOccidental. Payroll type and period go
    ''' as empty strings, so only FechaInicial and FechaFinal select the data.
    ''' </summary>
    Private Function GetPolizaFiniquitosGardazo(ByVal ClavePeriodo As String, ByVal FechaInicial As Date, ByVal FechaFinal As Date) As DataTable
        Dim dt As New DataTable
        Dim da As SqlClient.SqlDataAdapter
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Try
            cn = New SqlConnection(gCONFIG.SystemConnectionString)

            cn.Open()

            cmd = New SqlCommand()
            cmd.Connection = cn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosDalbebexVta_"

            cmd.Parameters.Add("@TIPO_NOMINA", "")
            cmd.Parameters.Add("@CLAVE_PERIODO", "")
            cmd.Parameters.Add("@fecha_i", FechaInicial)
            cmd.Parameters.Add("@fecha_f", FechaFinal)

            da = New SqlClient.SqlDataAdapter(cmd)
            da.Fill(dt)
            ' Left as Nothing when an exception occurs, because the error goes to a message box
            ' instead of being rethrown.
            GetPolizaFiniquitosGardazo = dt

        Catch ex As Exception
            MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosGardazo : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            dt.Dispose()
            If da IsNot Nothing Then da.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try
    End Function

End Class
End Namespace
