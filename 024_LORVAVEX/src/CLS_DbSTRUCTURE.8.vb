' Builds column descriptions for three tables and updates a database from SQL scripts embedded in
' the assembly. Each getEstructura function clones the empty schema of dtESTRUCTURA and adds one
' row per column, holding its name, SQL type, default text, nullable flag and identity flag. Any
' exception in these functions makes them return Nothing. ActualizaStoreProceduresDatabase records
' progress in dtEVENTOS, asks LoadSqlScript for a reader over the named resource, and passes it to
' ExecuteSqlScript, which splits the text into batches and runs them over one connection; the
' caller closes the reader afterwards. InitDatosLicencia saves a fixed licence record through
' CLS_LIC_LOCAL.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.General
Imports System.IO
Imports LORVAVEX.PROCNASA.Classes

Partial Public Class CLS_DbSTRUCTURE
    ''' <summary>
    ''' Returns 25 column rows in the order added: ID as the only non-null identity column, three
    ''' nvarchar(10) keys, then porc0 through porc100 in steps of 5 (21 columns), each numeric(18,2)
    ''' with default text "0".
    ''' </summary>
    Private Function getEstructura_espirit_dbSTAFFING() As DataTable
        Try
            ' Clone copies the columns of dtESTRUCTURA without its rows, so each call starts from
            ' an empty table of the same shape; a column name below that dtESTRUCTURA lacks makes
            ' the assignment throw and the function return Nothing.
            Dim dt As DataTable = dtESTRUCTURA.Clone
            ' The table name travels with the rows so whoever reads the table knows which database
            ' table the rows describe.
            dt.TableName = "dbSTAFFING"
            With dt
                Dim row As DataRow
                row = .NewRow
                row("campo") = "ID"
                row("tipo") = "numeric(18,0)"
                row("default") = ""
                ' ID is the only row here with null False and IDENTITY True; all other columns
                ' allow nulls.
                row("null") = False
                row("IDENTITY") = True
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_SUCURSAL"
                row("tipo") = "nvarchar(10)"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_DEPTO"
                row("tipo") = "nvarchar(10)"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_PUESTO"
                row("tipo") = "nvarchar(10)"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc0"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc5"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc10"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc15"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc20"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc25"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc30"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc35"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc40"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc45"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc50"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc55"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc60"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc65"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc70"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc75"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc80"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc85"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc90"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc95"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "porc100"
                row("tipo") = "numeric(18,2)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)
            End With
            Return dt
        Catch ex As Exception
            ' No Return is reached after the catch, so the function yields Nothing and callers
            ' must handle that.
            MessageBox.Show("getEstructura_espirit_dbSTAFFING : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns 20 column rows: identity ID, CLAVE_RELOJ, mensaje nvarchar(50), four float columns
    ''' defaulting to "0", six nvarchar(10) CLAVE_ columns, ID_LECTOR, ip, puerto and four bit flags
    ''' defaulting to "1".
    ''' </summary>
    Private Function getEstructura_espirit_dbRECONFIG() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbRECONFIG"
            With dt
                Dim row As DataRow
                row = .NewRow
                row("campo") = "ID"
                row("tipo") = "numeric(18,0)"
                row("default") = ""
                row("null") = False
                row("IDENTITY") = True
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_RELOJ"
                row("tipo") = "nvarchar(10)"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "mensaje"
                row("tipo") = "nvarchar(50)"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "tolerancia_entrada"
                ' The four float columns from tolerancia_entrada to tiempo_entre_chk share type
                ' float and default text "0".
                row("tipo") = "float"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "tolerancia_retardo"
                row("tipo") = "float"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "ret_para_falta"
                row("tipo") = "float"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "tiempo_entre_chk"
                row("tipo") = "float"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_AUSENTISMO"
                row("tipo") = "nvarchar(10)"
                ' The default text here is the SQL literal '' (two single quotes), not the empty
                ' value given to CLAVE_RELOJ and mensaje above.
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_RETARDOS"
                row("tipo") = "nvarchar(10)"
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_HRS_EXTRA"
                row("tipo") = "nvarchar(10)"
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_PRIMA_DOM"
                row("tipo") = "nvarchar(10)"
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_DIAS_FEST"
                row("tipo") = "nvarchar(10)"
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_OMISION"
                row("tipo") = "nvarchar(10)"
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "ID_LECTOR"
                row("tipo") = "numeric(18,0)"
                row("default") = "0"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "ip"
                ' Fifteen characters is exactly the length of the longest dotted IPv4 text, such
                ' as 255.255.255.255.
                row("tipo") = "nvarchar(15)"
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "puerto"
                row("tipo") = "nvarchar(20)"
                row("default") = "''"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "msj_personal"
                row("tipo") = "bit"
                ' The four msj_ bit columns all default to "1".
                row("default") = "1"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "msj_vencimiento"
                row("tipo") = "bit"
                row("default") = "1"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "msj_cumpleanios"
                row("tipo") = "bit"
                row("default") = "1"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "msj_aniversario"
                row("tipo") = "bit"
                row("default") = "1"
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)
            End With
            Return dt
        Catch ex As Exception
            ' As in the other builders, the error is shown and the function returns Nothing.
            MessageBox.Show("getEstructura_espirit_dbRECONFIG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns five column rows: identity ID, CLAVE_TRABAJADOR, and three nullable image columns
    ''' with empty default text.
    ''' </summary>
    Private Function getEstructura_espirit_dbTRABHUELLAs() As DataTable
        Try
            Dim dt As DataTable = dtESTRUCTURA.Clone
            dt.TableName = "dbTRABHUELLAs"
            With dt
                Dim row As DataRow
                row = .NewRow
                row("campo") = "ID"
                row("tipo") = "numeric(18,0)"
                row("default") = ""
                row("null") = False
                row("IDENTITY") = True
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "CLAVE_TRABAJADOR"
                row("tipo") = "nvarchar(10)"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "huella1"
                row("tipo") = "image"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "huella2"
                row("tipo") = "image"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

                row = .NewRow
                row("campo") = "template"
                row("tipo") = "image"
                row("default") = ""
                row("null") = True
                row("IDENTITY") = False
                .Rows.Add(row)

            End With
            Return dt
        Catch ex As Exception
            MessageBox.Show("getEstructura_espirit_dbTRABHUELLAs : " & ex.Message)
        End Try
    End Function
    Public Sub ActualizaStoreProcedureBooks()
        Try
        Catch ex As Exception
            MessageBox.Show("ActualizaStoreProcedureBooks : " & ex.Message)
        End Try
    End Sub
    Public Sub ActualizaStoreProceduresEspirit()
        Try
        Catch ex As Exception
            MessageBox.Show("ActualizaStoreProceduresEspirit : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Shows each manifest resource name of the running assembly in its own message box; nothing is
    ''' returned. The names shown are the exact strings that LoadSqlScript must receive.
    ''' </summary>
    Public Sub GetEmbeddedResourceToStream()
        Dim Res As String() = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceNames()
        For Each v As String In Res
            MessageBox.Show(v & "")
        Next
    End Sub
    ''' <summary>
    ''' Adds an "En curso..." event row, runs the bundled script and then sets the same row to
    ''' "Correcto". A missing resource also ends as "Correcto". An exception, including a failed
    ''' batch in ExecuteSqlScript, skips that step.
    ''' </summary>
    Private Sub ActualizaStoreProceduresDatabase(ByVal ScriptName As String, ByVal ConnectionString As String)
        Try
            Dim _sr As StreamReader
            'agrega evento
            Dim dtr As DataRow
            ' The row is created and added before the script runs so a long run shows as "En
            ' curso..." while it works.
            dtr = dtEVENTOS.NewRow
            dtr("sistema") = ""
            dtr("accion") = "Actualiza Sql.SP [" & ScriptName.Trim & "]"
            dtr("estado") = "En curso..."
            dtr("mensaje") = ""
            dtr("estatus") = 3 'blanco
            dtEVENTOS.Rows.Add(dtr)
            ' DoEvents processes pending window messages so the UI can refresh before the blocking
            ' database work starts.
            Application.DoEvents()
            'Cargamos el script SPs
            _sr = LoadSqlScript("LORVAVEX." + ScriptName)
            If (Not _sr Is Nothing) Then
                Try
                    ExecuteSqlScript(_sr, ConnectionString)
                Finally
                    ' The reader is closed here even when ExecuteSqlScript throws; the exception
                    ' then reaches the outer Catch.
                    _sr.Close()
                End Try
            End If
            ' dtr still refers to the row already in dtEVENTOS, so this updates that row in place
            ' rather than adding a new one.
            dtr("estado") = "Correcto"
            Application.DoEvents()
        Catch ex As Exception
            MessageBox.Show("ActualizaStoreProceduresDatabase : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns a StreamReader over the named embedded resource, or Nothing when no resource has
    ''' that name or an exception occurs; the caller owns the reader and must close it.
    ''' </summary>
    Private Function LoadSqlScript(ByVal ScriptName As String) As StreamReader
        Try
            Dim _DBScriptStream As Stream
            ' GetManifestResourceStream returns Nothing instead of throwing when the name is not
            ' found.
            _DBScriptStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(ScriptName)
            If (Not _DBScriptStream Is Nothing) Then
                Dim _DBSr As StreamReader
                _DBSr = New StreamReader(_DBScriptStream)
                Return _DBSr
            End If
        Catch ex As Exception
            MessageBox.Show("LoadSqlScript : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits a generated SQL Server script into batches and runs them one after another on one
    ''' connection. GO is a client tool separator, not T-SQL, so it cannot be sent to the server.
    ''' Returns the count from the last batch. An error is shown and then thrown again.
    ''' </summary>
    Private Function ExecuteSqlScript(ByVal SqlScript As StreamReader, ByVal ConnectionString As String) As Integer
        Dim FilasAfectadas As Integer
        Dim Valor As Integer
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Try
            'Array para los separadores
            Dim _Sql As String = SqlScript.ReadToEnd()
            _Sql = Replace(_Sql, "GO" & vbCrLf & "/******", "ç" & vbCrLf & "/******")
            ' Each SET ANSI_NULLS / SET QUOTED_IDENTIFIER pair is removed with its GO lines, but
            ' only when written exactly with CRLF line ends; these statements are then not run at
            ' all.
            _Sql = Replace(_Sql, "SET ANSI_NULLS ON" & vbCrLf & "GO" & vbCrLf & "SET QUOTED_IDENTIFIER ON" & vbCrLf & "GO", "")
            _Sql = Replace(_Sql, "SET ANSI_NULLS OFF" & vbCrLf & "GO" & vbCrLf & "SET QUOTED_IDENTIFIER OFF" & vbCrLf & "GO", "")
            _Sql = _Sql.TrimEnd()
            ' A final "GO" after the last line has no header after it, so it is removed here: for
            ' text ending "...END" & vbCrLf & "GO" the last two characters are cut, leaving
            ' "...END" & vbCrLf.
            If _Sql.EndsWith(vbCrLf & "GO", StringComparison.Ordinal) Then _Sql = _Sql.Substring(0, _Sql.Length - 2)
            Dim s As String()
            s = _Sql.Split("ç".ToCharArray())
            'Abrimos conexión
            oConn = New SqlConnection(ConnectionString)
            oConn.Open()
            'Creamos objeto comando
            oCmd = New SqlCommand()
            oCmd.Connection = oConn
            ' Each batch may run up to 300 seconds before the command times out.
            oCmd.CommandTimeout = 300
            oCmd.CommandType = CommandType.Text
            oCmd.CommandText = SqlScript.ReadToEnd()
            'Ejecutamos los scripts
            Dim i As Integer
            ' Batches run in script order on the same open connection, so an object created in one
            ' batch exists for the next; a failing batch stops the loop and the later batches are
            ' not run.
            For i = 0 To UBound(s)
                oCmd.CommandText = s(i)
                Valor = oCmd.ExecuteNonQuery()
            Next
            Return Valor
        Catch ex As Exception
            MessageBox.Show("ExecuteSqlScript : " & ex.Message)
            Throw
        Finally
            ' The variables may still be Nothing if the failure happened before they were created,
            ' hence the checks before closing and disposing.
            If oConn IsNot Nothing Then oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            If oConn IsNot Nothing Then oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Saves one licence record with fixed values to the system database given by
    ''' MOD_GLOBAL.gCONFIG.SystemConnectionString.
    ''' </summary>
    Private Sub InitDatosLicencia()
        Try
            Dim LC As New CLS_LIC_LOCAL
            LC.ConnectionString = MOD_GLOBAL.gCONFIG.SystemConnectionString
            With LC
                .IdLicencia = "00000"
                .IdCliente = "00000"
                .TipoCliente = "xxxxx"
                .IdProyecto = "00000"
                .NombreProyecto = "** ESPIRIT **"
                ' VB date literals are month/day/year, so this is the last day of 2099.
                .FechaCaducidad = #12/31/2099#
                .MaxProyectos = "1"
                .MaxUsuarios = "100"
                .EstatusLicencia = "0"
                ' The verification date is the moment this method runs, so each call stores a new
                ' time.
                .FechaUltimaVerificacion = Date.Now
                .TipoLicencia = "1"
                .ObjectId = "usuarioejemplo"
                .isLibrary = "0"
            End With
            LC.SaveLicInfo()
        Catch ex As Exception
            MessageBox.Show("InitDatosLicencia : " & ex.Message)
        End Try
    End Sub


End Class
