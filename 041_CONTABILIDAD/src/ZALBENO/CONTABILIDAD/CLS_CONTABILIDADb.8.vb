' Builds an accounting journal entry (póliza) from payroll data and provides the database lookups
' and text-padding helpers around it. GeneraPolizaVelnotro fetches the entry's rows through
' GetPolizaNominaVelnoTro and takes the header values from the first row. It then calls a stored
' procedure that creates the master record and returns its ID and a PROCEDE flag. Only when that
' flag is "SI" does it insert one detail line per fetched row, linked by that ID. The shared
' lookup functions each open their own connection, run one stored procedure or query, and return
' the filled DataTable, or show a message box and return Nothing on any exception.
Imports CONTABILIDAD.ZALBENO.CONTABILIDAD.MOD_GENERAL
Imports LORVAVEX.ESPIRIT
Imports System.Data.SqlClient

Namespace ZALBENO.CONTABILIDAD
    Partial Public Class CLS_CONTABILIDADb
        ''' <summary>
        ''' Runs in two database stages, each on its own connection: first the master record is
        ''' created, then the detail lines are written under the master ID. Of the parameters, only
        ''' ClavePeriodo, FechaInicio, FechaFin, CveEmpresa and CveTipoNomina feed the query. Every
        ''' failure ends in a message box rather than an exception reaching the caller.
        ''' </summary>
        Private Sub GeneraPolizaVelnotro(ByVal TipoPoliza As PolizaContableType, ByVal ClavePeriodo As String, ByVal FechaInicio As DateTime, ByVal FechaFin As DateTime, ByVal FileName As String, ByVal WithNomina As Boolean, ByVal WithProvisiones As Boolean, ByVal filtroSucursal As String, ByVal Comision As Double, ByVal Inactivos As String, ByVal CveEmpresa As String, ByVal CveTipoNomina As String)
            Dim dtPoliza As DataTable
            'Se crea maestro
            Dim Consec As Integer
            Dim Prefijo As String
            Dim FechaPol As Date
            Dim Referencia As String
            Dim Usuario As String
            Dim Observaciones As String

            Dim Cuenta As String
            Dim SubCuenta As String
            Dim Cargo As Double
            Dim Credito As Double
            Dim drCpto As DataRow
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Dim Procede As String
            Dim regs As Integer
            'fin creamaestro
            Try

                ' If the fetch fails it returns Nothing, and if no rows match the table is empty;
                ' either way Rows(0) throws below and lands in this method's Catch, so the user
                ' sees a second error message.
                dtPoliza = GetPolizaNominaVelnoTro(ClavePeriodo, FechaInicio, FechaFin, CveEmpresa.Trim, CveTipoNomina.Trim)
                ' Header values are read only from the first row; later rows contribute only their
                ' account, subaccount and amounts to the detail lines.
                Prefijo = dtPoliza.Rows(0)("PREFIJO")
                FechaPol = dtPoliza.Rows(0)("FECHA_INI")
                Usuario = dtPoliza.Rows(0)("USUARIO")
                Referencia = dtPoliza.Rows(0)("REFERENCIA")
                Observaciones = dtPoliza.Rows(0)("OBSERVACIONES")
                'insertamos maestro
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                ' CommandTimeout is in seconds, so 30000 allows a wait of about 8.3 hours before
                ' the call fails.
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                ' The single row this procedure returns carries ID, the key for the detail lines,
                ' and PROCEDE, which says whether the entry may be written.
                cmd.CommandText = "sp_CLS_CONTABILIDAD_CreaMaestroPolizaVelnoTro_"

                cmd.Parameters.Add("@PREFIJO", CStr(Prefijo).Trim())
                cmd.Parameters.Add("@FECHA", CDate(FechaPol))
                cmd.Parameters.Add("@USUARIO", CStr(Usuario).Trim())
                cmd.Parameters.Add("@REFERENCIA", CStr(Referencia).Trim)
                cmd.Parameters.Add("@OBSERVACIONES", CStr(Observaciones).Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                ' Consec must be read before the connection closes; it is the only link between
                ' the master record and the detail lines inserted below.
                Consec = dt.Rows(0)("ID")
                Procede = dt.Rows(0)("PROCEDE")

                con.Close()
                cmd.Dispose()
                dt.Dispose()
                da.Dispose()
                con.Dispose()


                ' Any value other than "SI" takes the warning branch, so no detail lines are
                ' written for an entry the procedure has refused.
                If Procede = "SI" Then
                    'Insertamos el detalle
                    con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                    con.Open()

                    ' One command object is reused for every detail row, which is why its
                    ' parameter collection is cleared after each execution.
                    cmd = New SqlCommand
                    cmd.Connection = con
                    cmd.CommandTimeout = 30000
                    cmd.CommandType = CommandType.StoredProcedure

                    For Each drCpto In dtPoliza.Rows

                        ' IIf evaluates both branches but only returns the chosen one. A null
                        ' column becomes "0" for account fields or 0 for amounts, so a row with
                        ' null cargo and credito 1500 is sent as @DEBE 0 and @HABER 1500.
                        Cuenta = IIf(Not IsDBNull(drCpto("cuenta")), drCpto("cuenta"), "0")
                        SubCuenta = IIf(Not IsDBNull(drCpto("subcuenta")), drCpto("subcuenta"), "0")
                        Cargo = IIf(Not IsDBNull(drCpto("cargo")), drCpto("cargo"), 0)
                        Credito = IIf(Not IsDBNull(drCpto("credito")), drCpto("credito"), 0)

                        cmd.CommandText = "sp_CLS_CONTABILIDAD_CreaDetallePolizaVelnoTro_"

                        cmd.Parameters.Add("@ID", CInt(Consec))
                        cmd.Parameters.Add("@CUENTA", CStr(Cuenta).Trim)
                        cmd.Parameters.Add("@SUBCUENTA", CStr(SubCuenta).Trim)
                        ' Every detail line takes the master's observations as its concept text,
                        ' not a value from its own row.
                        cmd.Parameters.Add("@CONCEPTO", CStr(Observaciones).Trim)
                        cmd.Parameters.Add("@DEBE", CDbl(Cargo))
                        cmd.Parameters.Add("@HABER", CDbl(Credito))

                        ' regs receives the affected-row count from the insert, and nothing reads
                        ' it afterwards.
                        regs = cmd.ExecuteNonQuery()
                        ' Without this clear, the next iteration would add a second @ID and the
                        ' other parameters again to the same collection.
                        cmd.Parameters.Clear()



                    Next

                    con.Close()
                    cmd.Dispose()
                    dt.Dispose()
                    da.Dispose()
                    con.Dispose()


                    MessageBox.Show("Poliza Generada")
                Else
                    MessageBox.Show("La poliza ya fue procesada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)





                End If

            Catch ex As Exception
                ' This handler covers both database errors and the case of an empty or missing
                ' result from GetPolizaNominaVelnoTro.
                MessageBox.Show("CLS_CONTABILIDAD.GeneraPolizaVelnotro : " & ex.Message)
            Finally
                ' These Dispose calls can repeat ones made inside the Try; the IDisposable pattern
                ' allows a second call on an object that is already disposed.
                If cmd IsNot Nothing Then cmd.Dispose()
                If con IsNot Nothing Then con.Dispose()
                If dtPoliza IsNot Nothing Then dtPoliza.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Gets the entry's rows for one payroll type, period, company and date range, and returns
        ''' Nothing after showing a message if the call fails. GeneraPolizaVelnotro expects the
        ''' columns PREFIJO, FECHA_INI, USUARIO, REFERENCIA, OBSERVACIONES, cuenta, subcuenta, cargo
        ''' and credito.
        ''' </summary>
        Private Function GetPolizaNominaVelnoTro(ByVal ClavePeriodo As String, ByVal FechaInicial As DateTime, ByVal FechaFinal As DateTime, ByVal CveEmpresa As String, ByVal CveTipoNomina As String) As DataTable
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaNominaVelnoTro_"

                ' The payroll type and company keys are trimmed here, even though the caller has
                ' already trimmed them.
                cmd.Parameters.Add("@CLAVE_TIPONOMINA", CStr(CveTipoNomina).Trim())
                cmd.Parameters.Add("@CLAVE_PERIODO", ClavePeriodo)
                cmd.Parameters.Add("@fecha_i", FechaInicial)
                cmd.Parameters.Add("@fecha_f", FechaFinal)
                cmd.Parameters.Add("@CVEEMPRESA", CStr(CveEmpresa).Trim)
                ' The login of the current global user is sent along, so the result may depend on
                ' who runs the process.
                cmd.Parameters.Add("@USUARIO", MOD_GLOBAL.gUSUARIO.Login.Trim)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaNominaVelnoTro : " & ex.Message)
            Finally
                If con IsNot Nothing Then con.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If con IsNot Nothing Then con.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as GetPolizaNominaVelnoTro, but only the date range comes from the
        ''' arguments; ClavePeriodo is received and not sent.
        ''' </summary>
        Private Function GetPolizaFiniquitosVelnoTro(ByVal ClavePeriodo As String, ByVal FechaInicial As DateTime, ByVal FechaFinal As DateTime) As DataTable
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPolizaFiniquitosDalbebexVta_"

                ' Payroll type and period go to the procedure as empty strings, so only the two
                ' dates vary between calls.
                cmd.Parameters.Add("@TIPO_NOMINA", "")
                cmd.Parameters.Add("@CLAVE_PERIODO", "")
                cmd.Parameters.Add("@fecha_i", FechaInicial)
                cmd.Parameters.Add("@fecha_f", FechaFinal)

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.GetPolizaFiniquitosVelnoTro : " & ex.Message)
            Finally
                con.Close()
                cmd.Dispose()
                dt.Dispose()
                da.Dispose()
                con.Dispose()
            End Try
        End Function


        ''' <summary>
        ''' Pads the text form of a number with a fill character up to Longitud, on the left when
        ''' Lado is 0 and on the right otherwise. For example, 42 with length 5, side 0 and "0"
        ''' gives "00042", and with side 1 and " " it gives "42   ". Text already at or over
        ''' Longitud is returned unchanged and is never shortened. CStr follows the current culture,
        ''' so 3.5 may become "3.5" or "3,5" before padding.
        ''' </summary>
        Public Shared Function InsertaCaracterEnNumero(ByVal Numero As Double, ByVal Longitud As Integer, ByVal Lado As Integer, ByVal Caracter As String) As String

            ' Parametros:   Numero     : El numero al cual se le van a insertar los caracteres
            '               Longitud   : la longitud final de la cadena devuelta
            '               Lado       :  = 0  a la izquierda
            '                           != 0  a la derecha
            '               Caracter   : el caracter que se usara para insertar

            ' Devuelve        : El numero con el numero de caracteres indicado 

            Dim intJ As Integer
            Dim intLengthAux As Integer
            Dim strRes As String

            strRes = ""

            ' Only the first character of Caracter is used, so passing "0#" pads with "0".
            Caracter = Mid(Caracter, 1, 1)

            If Lado = 0 Then
                ' When the number's text is longer than Longitud, this count is zero or negative,
                ' the loop does not run, and the text is returned as is.
                intLengthAux = Longitud - Len(CStr(Numero))
                For intJ = 0 To intLengthAux - 1
                    strRes = strRes & Caracter
                Next
                strRes = strRes & CStr(Numero)
            Else
                intLengthAux = Longitud - Len(CStr(Numero))
                For intJ = 0 To intLengthAux - 1
                    strRes = strRes & Caracter
                Next
                strRes = CStr(Numero) & strRes
            End If

            InsertaCaracterEnNumero = strRes

        End Function
        ''' <summary>
        ''' Same padding as InsertaCaracterEnNumero, applied to a string after trimming it. For
        ''' example, "AB " with length 4, side 0 and "*" trims to "AB" and returns "**AB".
        ''' </summary>
        Public Shared Function InsertaCaracterEnCadena(ByVal Cadena As String, ByVal Longitud As Integer, ByVal Lado As Integer, ByVal Caracter As String) As String

            ' Parametros:   Cadena     : La cadena a la cual se le van a insertar los caracteres
            '               Longitud   : la longitud final de la cadena devuelta
            '               Lado       :  = 0  a la izquierda
            '                           != 0  a la derecha
            '               Caracter   : el caracter que se usara para insertar

            ' Devuelve        : La cadena con el numero de caracteres indicado 

            Dim intJ As Integer
            Dim intLengthAux As Integer
            Dim strRes As String

            strRes = ""

            Caracter = Mid(Caracter, 1, 1)

            ' Trimming first means leading and trailing spaces are never counted toward Longitud;
            ' a Nothing Cadena would fail on this call.
            Cadena = Cadena.Trim

            If Lado = 0 Then
                intLengthAux = Longitud - Len(CStr(Cadena))
                For intJ = 0 To intLengthAux - 1
                    strRes = strRes & Caracter
                Next
                strRes = strRes & CStr(Cadena)
            Else
                intLengthAux = Longitud - Len(CStr(Cadena))
                For intJ = 0 To intLengthAux - 1
                    strRes = strRes & Caracter
                Next
                strRes = CStr(Cadena) & strRes
            End If

            InsertaCaracterEnCadena = strRes

        End Function
        ''' <summary>
        ''' Right-pads the trimmed Source to Length, so "  ABC" with "0" and 6 gives "ABC000". When
        ''' the trimmed text already reaches Length, the first Length characters of the untrimmed
        ''' Source are returned instead: " ABCD" with 4 gives " ABC".
        ''' </summary>
        Private Function FillStringRigth(ByVal Source As String, ByVal [Character] As Char, ByVal Length As Integer) As String
            If Source.Trim.Length < Length Then
                Dim remaining As Integer = Length - Source.Trim.Length
                Return Source.Trim & New String([Character], remaining)
            Else
                Return Mid(Source, 1, Length)
            End If
        End Function
        ''' <summary>
        ''' Mirror of FillStringRigth that pads on the left, so "7" with "0" and 3 gives "007". The
        ''' cut-off branch likewise keeps the first Length characters of the untrimmed Source.
        ''' </summary>
        Private Function FillStringLeft(ByVal Source As String, ByVal [Character] As Char, ByVal Length As Integer) As String
            If Source.Trim.Length < Length Then
                Dim remaining As Integer = Length - Source.Trim.Length
                Return New String([Character], remaining) & Source.Trim
            Else
                Return Mid(Source, 1, Length)
            End If
        End Function
        ''' <summary>
        ''' Lists the periods of a payroll type for one company. It uses the CONN_STRING_SIST
        ''' setting rather than SystemConnectionString, so it may reach a different database than
        ''' the póliza methods.
        ''' </summary>
        Public Shared Function GetPeriodosByTipoNominaEmpresa(ByVal TipoNomina As String, ByVal CveEmpresa As String) As DataTable
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_GetPeriodosByTipoNominaEmpresa_"

                cmd.Parameters.Add("@TIPO_NOMINA", CStr(TipoNomina).Trim())
                cmd.Parameters.Add("@CVEEMPRESA", CStr(CveEmpresa).Trim())

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("GetPeriodosByTipoNominaEmpresa : " & ex.Message)
            Finally
                If con IsNot Nothing Then con.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If con IsNot Nothing Then con.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Same lookup as GetPeriodosByTipoNominaEmpresa without the company filter, on the same
        ''' CONN_STRING_SIST connection.
        ''' </summary>
        Public Shared Function GetPeriodosByTipoNomina(ByVal TipoNomina As String) As DataTable
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.CONN_STRING_SIST)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_rpt_GetPeriodosByTipoNomina_"

                cmd.Parameters.Add("@TIPO_NOMINA", CStr(TipoNomina).Trim())

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("GetConceptosPeriodoActual : " & ex.Message)
            Finally
                If con IsNot Nothing Then con.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If con IsNot Nothing Then con.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Reads every row of dbPOLIZA_Path with a plain text query and a 500-second timeout, far
        ''' shorter than the stored-procedure calls. The caller decides which column and row hold
        ''' the path.
        ''' </summary>
        Public Shared Function TomaRuta() As DataTable
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 500
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "select * from dbPOLIZA_Path"

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.TomaRuta : " & ex.Message)
            Finally
                If con IsNot Nothing Then con.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If con IsNot Nothing Then con.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Sends the trimmed path to a stored procedure and returns whatever table it produces.
        ''' With no declared return type, the function's result is typed as Object.
        ''' </summary>
        Public Shared Function ActualizaRuta(ByVal Ruta As String)
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CONTABILIDAD_GetPathArchivo_"
                ' Ruta is trimmed before sending, so a Nothing argument fails here and goes to the
                ' Catch.
                cmd.Parameters.Add("@path", Ruta.Trim())

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.TomaRuta : " & ex.Message)
            Finally
                If con IsNot Nothing Then con.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If con IsNot Nothing Then con.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Passes the entry type, period key, date range, month and fiscal year to the
        ''' period-validation procedure. It returns that procedure's result table for the caller to
        ''' interpret, or Nothing after a message if the call fails.
        ''' </summary>
        Public Shared Function ValidaPeriodo(ByVal TipoPoliza As Integer, ByVal Periodo As String, ByVal FechaI As Date, ByVal FechaF As Date, ByVal Mes As Integer, ByVal Ejercicio As Integer) As DataTable
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CONTABILIDAD_GetValidaPeriodo_"

                cmd.Parameters.Add("@TIPOPOLIZA", CInt(TipoPoliza))
                cmd.Parameters.Add("@CVEPER", CStr(Periodo).Trim())
                cmd.Parameters.Add("@FECHAI", CDate(FechaI))
                cmd.Parameters.Add("@FECHAF", CDate(FechaF))
                cmd.Parameters.Add("@MES", CInt(Mes))
                cmd.Parameters.Add("@EJERCICIO", CInt(Ejercicio))

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.ValidaPeriodo : " & ex.Message)
            Finally
                If con IsNot Nothing Then con.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If con IsNot Nothing Then con.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Returns the accounts configured for the concepts of an entry type, period and date
        ''' range. This lets a caller check account setup before generating an entry; on failure it
        ''' shows a message and returns Nothing.
        ''' </summary>
        Public Shared Function ValidaCuentas(ByVal TipoPoliza As Integer, ByVal Periodo As String, ByVal FechaI As Date, ByVal FechaF As Date) As DataTable
            Dim con As SqlConnection
            Dim cmd As SqlCommand
            Dim da As SqlDataAdapter
            Dim dt As New DataTable

            Try
                con = New SqlConnection(MOD_GLOBAL.gCONFIG.SystemConnectionString)
                con.Open()

                cmd = New SqlCommand
                cmd.Connection = con
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CLS_CONTABILIDAD_GetCuentasConceptos_"

                cmd.Parameters.Add("@TIPOPOLIZA", CInt(TipoPoliza))
                cmd.Parameters.Add("@CVEPER", CStr(Periodo).Trim())
                cmd.Parameters.Add("@FECHAI", CDate(FechaI))
                cmd.Parameters.Add("@FECHAF", CDate(FechaF))

                da = New SqlDataAdapter(cmd)
                da.Fill(dt)
                Return dt
            Catch ex As Exception
                MessageBox.Show("CLS_CONTABILIDAD.ValidaCuentas : " & ex.Message)
            Finally
                If con IsNot Nothing Then con.Close()
                If cmd IsNot Nothing Then cmd.Dispose()
                dt.Dispose()
                If da IsNot Nothing Then da.Dispose()
                If con IsNot Nothing Then con.Dispose()
            End Try
        End Function

    End Class
End Namespace
