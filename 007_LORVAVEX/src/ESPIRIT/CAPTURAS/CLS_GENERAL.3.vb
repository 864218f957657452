' Wraps a set of stored procedures behind one method each. Every method opens its own connection
' from gCONFIG.CONN_STRING_SIST, runs one procedure and closes and disposes everything in a
' Finally block, so the connection string is the only state the methods share. Readers fill a
' DataTable and return it, and writers call ExecuteNonQuery. Errors are shown in a message box and
' not rethrown, so callers see Nothing or 0 rather than an exception. InsertLogo and GetLogo form
' a pair: one stores a file's bytes as an image blob for a company and branch, and the other
' decodes those bytes back into an Image.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient

Namespace ESPIRIT.CAPTURAS
Partial Public Class CLS_GENERAL

    ''' <summary>
    ''' Runs the procedure with the trimmed document key and company key and returns its rows. If
    ''' anything fails, it shows a message and returns Nothing, so callers must check for Nothing
    ''' before using the table.
    ''' </summary>
    Public Shared Function GetPropiedadesDocumentoByEmpresa(ByVal Clave As String, ByVal CveEmp As String) As DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable
        Try
            ' A new connection is built on every call. ADO.NET connection pooling, which is on by
            ' default, is what keeps these repeated opens cheap.
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            ' CommandTimeout is in seconds, so 30000 allows about 8 hours 20 minutes before the
            ' call gives up. Every method in this class uses the same value.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetPropiedadesDocumentoByEmpresa_"
            ' Parameters.Add(name, value) infers the SQL type from the .NET value. Trim strips
            ' padding, so "01 " is sent as "01". A Nothing argument throws here, inside the Try,
            ' and the method ends in the message box.
            cmd.Parameters.Add("@CLAVE", Clave.Trim)
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim)

            da = New SqlDataAdapter(cmd)

            ' The connection is already open, so Fill leaves it open when it finishes. It is
            ' closed later by the Finally block.
            da.Fill(tbl)

            Return tbl
        Catch ex As Exception
            ' The exception is swallowed after the message. Execution falls off the end of the
            ' function, which returns Nothing.
            MessageBox.Show("GetPropiedadesDocumentoByEmpresa : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Unlike the ByEmpresa variant below, tipo is passed without Trim, so any padding reaches the
    ''' procedure unchanged.
    ''' </summary>
    Public Shared Function GetCatalogoDocumentosVarios(ByVal tipo As String) As DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDocumentosVarios_"
            cmd.Parameters.Add("@TIPO", tipo)

            da = New SqlDataAdapter(cmd)

            da.Fill(tbl)

            Return tbl
        Catch ex As Exception
            MessageBox.Show("CLS_GENERAL.GetCatalogoDocumentosVarios_ : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetCatalogoDocumentosVarios, narrowed by company. Both keys are trimmed here.
    ''' </summary>
    Public Shared Function GetCatalogoDocumentosVariosByEmpresa(ByVal tipo As String, ByVal CveEmp As String) As DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()
            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CLS_CATALOGOS_GetCatalogoDocumentosVariosByEmpresa_"
            cmd.Parameters.Add("@TIPO", tipo.Trim)
            cmd.Parameters.Add("@CVEEMP", CveEmp.Trim)

            da = New SqlDataAdapter(cmd)

            da.Fill(tbl)

            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoDocumentosVariosByEmpresa : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no arguments and returns the full result of the procedure, or Nothing on error.
    ''' </summary>
    Public Shared Function GetTrabajadoresTodos() As DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetTrabajadoresTodos_"

            da = New SqlDataAdapter(cmd)

            da.Fill(tbl)

            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetTrabajadoresTodos : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns 1 only when the procedure ran without error. When the Catch ran, it returns 0, the
    ''' Integer default. Any rows the procedure returns are loaded and then discarded.
    ''' </summary>
    Public Shared Function AfectaNominaBaja(ByVal Trabajador As String, ByVal Operacion As Integer, ByVal FechaBaja As Date) As Integer
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_AfectaNominaBaja_"
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", Trabajador)
            ' Operacion is sent as an int and FechaBaja as a datetime. Both types are inferred
            ' from the .NET values.
            cmd.Parameters.Add("@OPERACION", Operacion)
            cmd.Parameters.Add("@FECHABAJA", FechaBaja)

            da = New SqlDataAdapter(cmd)

            ' Fill is used here only to execute the procedure. The filled table is never read.
            da.Fill(tbl)

            Return 1
        Catch ex As Exception
            MessageBox.Show("AfectaNominaBaja : " & ex.Message)
        Finally
            cnn.Close()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Instance method, unlike the Shared readers above. It returns Nothing in four cases: no row,
    ''' a NULL logo, bytes that do not decode as an image, or a failed query. Only the last case
    ''' shows a message.
    ''' </summary>
    Public Function GetLogo(ByVal ClaveCompania As String, ByVal ClaveSucursal As String) As Image
        Dim conn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable

        Try
            conn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            conn.Open()

            cmd = New SqlCommand
            cmd.Connection = conn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetCompaniaLogoByClave_"
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania.Trim)
            cmd.Parameters.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)

            da = New SqlDataAdapter(cmd)

            da.Fill(tbl)

            ' With zero rows, control skips to the end of the function, which returns Nothing.
            If tbl.Rows.Count > 0 Then
                ' A NULL column comes back as DBNull.Value rather than Nothing, so it must be
                ' tested with IsDBNull before the cast.
                If Not IsDBNull(tbl.Rows(0)("logo")) Then
                    Dim documento() As Byte
                    ' Option Strict Off is what allows this implicit conversion from Object to
                    ' Byte().
                    documento = tbl.Rows(0)("logo")
                    If Not documento Is Nothing Then
                        Try
                            ' The stream is left open. GDI+ needs the source stream to stay open
                            ' for the whole lifetime of an Image created by FromStream.
                            Dim ms As New IO.MemoryStream(documento)
                            Return System.Drawing.Image.FromStream(ms)
                        Catch ex As Exception
                            Return Nothing
                        End Try
                    End If
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("GetLogo : " & ex.Message)
        Finally
            conn.Close()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cmd Is Nothing Then cmd.Dispose()
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file into memory and sends it, with the company and branch keys and names,
    ''' to the insert procedure. It returns the ExecuteNonQuery count. It returns 0 when the file
    ''' does not exist or when an error occurs.
    ''' </summary>
    Public Function InsertLogo(ByVal FileName As String, ByVal ClaveCompania As String, ByVal NombreCompania As String, ByVal ClaveSucursal As String, ByVal NombreSucursal As String) As Integer
        Dim s As IO.Stream
        Dim documento() As Byte
        Dim i As Integer
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand

        Try
            If File.Exists(FileName) Then
                s = New FileStream(FileName, FileMode.Open, FileAccess.Read)
                ' The array's upper bound is Length - 1. For a 2048-byte file this gives indices 0
                ' to 2047, which is 2048 elements, one per byte.
                documento = New Byte(s.Length - 1) {}
                ' Read returns the number of bytes it delivered. That value in i is later
                ' overwritten by the ExecuteNonQuery result.
                i = s.Read(documento, 0, documento.Length)
                ' Closing the stream here releases the file handle before the database work. The
                ' Kill in the Finally block needs that handle released to delete the file.
                s.Close()

                cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnn.Open()

                cmd = New SqlCommand
                cmd.Connection = cnn
                cmd.CommandTimeout = 30000
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "sp_CAP_InsertCompaniaLogo_ "
                cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania.Trim)
                cmd.Parameters.Add("@nombre_compania", NombreCompania.Trim)
                cmd.Parameters.Add("@CLAVE_SUCURSAL", ClaveSucursal.Trim)
                cmd.Parameters.Add("@nombre_sucursal", NombreSucursal.Trim)
                ' The parameter is typed explicitly as SqlDbType.Image, so the byte array is sent
                ' as an image blob and not as an inferred type.
                Dim par As New SqlParameter("@logo", SqlDbType.Image)
                par.Value = documento
                cmd.Parameters.Add(par)

                ' ExecuteNonQuery returns the affected-row count the procedure reports. This can
                ' be -1 when the procedure suppresses row counts.
                i = cmd.ExecuteNonQuery()
                Return i
            End If
        Catch ex As Exception
            MessageBox.Show("InsertLogo : " & ex.Message)
        Finally
            ' cnn and cmd stay Nothing when the file is missing, hence the checks before closing
            ' them.
            If Not cnn Is Nothing Then cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            If Not cnn Is Nothing Then cnn.Dispose()
            ' The file is deleted whenever it still exists, whether the insert succeeded or
            ' failed. Callers should pass a copy, not their only copy of the logo.
            If File.Exists(FileName) Then Kill(FileName)
        End Try
    End Function

    ''' <summary>
    ''' Sends the company key and message text to the update procedure. The affected count is stored
    ''' in i but never returned.
    ''' </summary>
    Public Function UpdateMensajeRecibo(ByVal Mensaje As String, ByVal ClaveCompania As String, ByVal NombreCompania As String) As Integer
        Dim s As IO.Stream
        Dim documento() As Byte
        Dim i As Integer
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand

        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_UpdateMensaje_Recibo_Nomina_"
            ' Neither value is trimmed here, unlike most company keys in this class.
            cmd.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania)
            cmd.Parameters.Add("@mensaje", Mensaje)

            i = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateMensajeRecibo : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads back the receipt message stored by UpdateMensajeRecibo for one company. It returns
    ''' Nothing on error.
    ''' </summary>
    Public Shared Function GetCatalogoMensajeRecibos(ByVal CveEmpresa As String) As DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_GetMensaje_Recibo_Nomina"
            cmd.Parameters.Add("@CLAVE_COMPANIA", CveEmpresa)

            da = New SqlDataAdapter(cmd)

            da.Fill(tbl)

            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoMensajeRecibos : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes no parameters and returns the whole fee catalog produced by the procedure, or Nothing
    ''' on error.
    ''' </summary>
    Public Shared Function GetCatalogoCuotasIMSS() As DataTable
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim tbl As New DataTable
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_GRL_CatalogoCuotasIMSS_"

            da = New SqlDataAdapter(cmd)

            da.Fill(tbl)

            Return tbl
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCuotasIMSS : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            tbl.Dispose()
            If Not da Is Nothing Then da.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Writes the four yearly amounts for one year, worker and concept within a company. Only the
    ''' company key is trimmed. The year, worker and concept keys are sent exactly as given.
    ''' </summary>
    Public Function UpdateAcumuladoAnualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String,
                                                   ByVal CLAVE_CONCEPTO As String, ByVal ANUAL As Double,
                                                   ByVal AGUINALDO As Double, ByVal PTU As Double, ByVal FINIQUITO As Double,
                                                   ByVal CveEmpresa As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_UpdateAcumuladoAnualTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            ' The Double amounts are inferred as SQL float parameters.
            cmd.Parameters.Add("@ANUAL", ANUAL)
            cmd.Parameters.Add("@AGUINALDO", AGUINALDO)
            cmd.Parameters.Add("@PTU", PTU)
            cmd.Parameters.Add("@FINIQUITO", FINIQUITO)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)


            ' The affected-row count is kept in i and is not passed back to the caller.
            i = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladoAnualTrabajador : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Removes the annual totals identified by the same four keys that the insert and update
    ''' methods use.
    ''' </summary>
    Public Function DeleteAcumuladoAnualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal CveEmpresa As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_DeleteAcumuladoAnualTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            i = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteAcumuladoAnualTrabajador : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Takes the same parameters as UpdateAcumuladoAnualTrabajador. Only the procedure called is
    ''' different.
    ''' </summary>
    Public Function InsertAcumuladoAnualTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String,
                                                   ByVal CLAVE_CONCEPTO As String, ByVal ANUAL As Double,
                                                   ByVal AGUINALDO As Double, ByVal PTU As Double, ByVal FINIQUITO As Double,
                                                   ByVal CveEmpresa As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_InsertAcumuladoAnualTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@ANUAL", ANUAL)
            cmd.Parameters.Add("@AGUINALDO", AGUINALDO)
            cmd.Parameters.Add("@PTU", PTU)
            cmd.Parameters.Add("@FINIQUITO", FINIQUITO)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            i = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertAcumuladoAnualTrabajador : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends one amount for each of the six two-month periods, BIMESTRE1 through BIMESTRE6, keyed
    ''' by year, worker, concept and trimmed company.
    ''' </summary>
    Public Function UpdateAcumuladoBimestralTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String,
                                                       ByVal CLAVE_CONCEPTO As String, ByVal BIMESTRE1 As Double, ByVal BIMESTRE2 As Double,
                                                       ByVal BIMESTRE3 As Double, ByVal BIMESTRE4 As Double, ByVal BIMESTRE5 As Double,
                                                       ByVal BIMESTRE6 As Double, ByVal CveEmpresa As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_UpdateAcumuladoBimestralTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@BIMESTRE1", BIMESTRE1)
            cmd.Parameters.Add("@BIMESTRE2", BIMESTRE2)
            cmd.Parameters.Add("@BIMESTRE3", BIMESTRE3)
            cmd.Parameters.Add("@BIMESTRE4", BIMESTRE4)
            cmd.Parameters.Add("@BIMESTRE5", BIMESTRE5)
            cmd.Parameters.Add("@BIMESTRE6", BIMESTRE6)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            i = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateAcumuladoBimestralTrabajador : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Takes the same six-period signature as UpdateAcumuladoBimestralTrabajador and calls the
    ''' insert procedure instead.
    ''' </summary>
    Public Function InsertAcumuladoBimestralTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String,
                                                       ByVal CLAVE_CONCEPTO As String, ByVal BIMESTRE1 As Double, ByVal BIMESTRE2 As Double,
                                                       ByVal BIMESTRE3 As Double, ByVal BIMESTRE4 As Double, ByVal BIMESTRE5 As Double,
                                                       ByVal BIMESTRE6 As Double, ByVal CveEmpresa As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_InsertAcumuladoBimestralTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@BIMESTRE1", BIMESTRE1)
            cmd.Parameters.Add("@BIMESTRE2", BIMESTRE2)
            cmd.Parameters.Add("@BIMESTRE3", BIMESTRE3)
            cmd.Parameters.Add("@BIMESTRE4", BIMESTRE4)
            cmd.Parameters.Add("@BIMESTRE5", BIMESTRE5)
            cmd.Parameters.Add("@BIMESTRE6", BIMESTRE6)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            i = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("InsertAcumuladoBimestralTrabajador : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Deletes bimonthly totals by year, worker, concept and company. Only the company key is
    ''' trimmed.
    ''' </summary>
    Public Function DeleteAcumuladoBimestralTrabajador(ByVal ANIO As String, ByVal CLAVE_TRABAJADOR As String, ByVal CLAVE_CONCEPTO As String, ByVal CveEmpresa As String)
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim i As Integer
        Try
            cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnn.Open()

            cmd = New SqlCommand
            cmd.Connection = cnn
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "sp_CAP_DeleteAcumuladoBimestralTrabajadorEmpresa_"
            cmd.Parameters.Add("@ANIO", ANIO)
            cmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)
            cmd.Parameters.Add("@CLAVE_CONCEPTO", CLAVE_CONCEPTO)
            cmd.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            ' Errors here end in the message box below. The caller gets no signal that the delete
            ' failed.
            i = cmd.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("DeleteAcumuladoBimestralTrabajador : " & ex.Message)
        Finally
            cnn.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
            cnn.Dispose()
        End Try
    End Function

End Class
End Namespace
