' Reads and writes per-company settings kept in the database: the logo image and the payroll
' receipt message, plus two catalogues that take no parameters. Each method opens its own
' connection from gCONFIG.CONN_STRING_SIST, runs one stored procedure and releases the connection,
' command and adapter in Finally. A logo goes in as the raw bytes of a file on disk and comes back
' as a System.Drawing.Image decoded from the stored bytes. Failures are shown in a MessageBox
' instead of being thrown, and the function then returns the default of its return type.
Imports System.IO
Imports System.Drawing
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.CAP_LORVEZA
Public Class CLS_GENERAL
    Private _foto As String
    Public Property Fotografia() As String
        Get
            Return _foto
        End Get
        Set(ByVal Value As String)
            _foto = Value

        End Set
    End Property

    ''' <summary>
    ''' Returns the company's logo as an Image, reading only the first row. It returns Nothing when
    ''' there is no row, when the logo column is DBNull, or when the bytes do not decode.
    ''' </summary>
    Public Function GetLogo(ByVal ClaveCompania As String) As Image

        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Dim tbl As New DataTable()
        Dim bytes As Byte()
        Dim t As String
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_GRL_GetCompaniaLogoByClave_"
            cmdQuery.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania)

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tbl)
            Dim img As Image

            If tbl.Rows.Count > 0 Then

                If Not IsDBNull(tbl.Rows(0)("logo")) Then

                    ' The cast assumes the logo column comes back as binary data. Any other type
                    ' throws into the outer Catch, which shows a message and returns Nothing.
                    bytes = CType(tbl.Rows(0)("logo"), Byte())

                    If Not bytes Is Nothing Then
                        Try
                            ' The MemoryStream is deliberately left open. Image.FromStream needs
                            ' its stream for as long as the Image is used, so wrapping it in Using
                            ' would make later drawing or saving fail.
                            Dim stream As New MemoryStream(bytes)
                            img = Image.FromStream(stream)

                        Catch ex As Exception
                            ' Bytes that are not a valid image give Nothing with no MessageBox,
                            ' unlike errors caught by the outer Try.
                            img = Nothing
                        End Try
                    Else
                        img = Nothing
                    End If
                Else
                    img = Nothing
                End If
            Else
                img = Nothing
            End If

            Return img


        Catch ex As Exception
            MessageBox.Show("GetLogo : " & ex.Message)
        Finally
            ' Runs after Return img as well. Disposing the DataTable and adapter here does not
            ' affect the Image already built.
            cnnCONSOFT.Close()
            tbl.Dispose()
            If Not adpDatos Is Nothing Then adpDatos.Dispose()
            If Not cmdQuery Is Nothing Then cmdQuery.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file at FileName into memory and sends it, with the company key and name, to
    ''' the logo procedure. If the file does not exist, nothing is sent and no message is shown.
    ''' </summary>
    Public Function InsertLogo(ByVal FileName As String,
                               ByVal ClaveCompania As String,
                                ByVal NombreCompania As String) As Integer
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Try
            Dim file As String = FileName
            Dim s As Stream
            Dim BinaryData As Byte()
            If IO.File.Exists(file) Then
                ' open file
                s = New System.IO.FileStream(file, _
                           FileMode.Open, _
                           FileAccess.Read)
                ' ReDim takes the upper bound, so Length - 1 gives exactly Length bytes. A
                ' 1024-byte file gives BinaryData(1023), and an empty file gives ReDim(-1), an
                ' empty array.
                ReDim BinaryData(CInt(s.Length) - 1)
                Dim read As Integer = s.Read(BinaryData, 0, BinaryData.Length)
                s.Close()

                'insert file
                cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                cnnCONSOFT.Open()

                cmdQuery = New SqlClient.SqlCommand
                cmdQuery.Connection = cnnCONSOFT
                cmdQuery.CommandType = CommandType.StoredProcedure
                cmdQuery.CommandText = "sp_CAP_InsertCompaniaLogo_ "
                cmdQuery.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania)
                cmdQuery.Parameters.Add("@nombre_compania", NombreCompania)
                ' The logo parameter is built with an explicit SqlDbType.Image, so the bytes go as
                ' binary data instead of a type inferred by Add.
                Dim par As New SqlClient.SqlParameter("@logo", SqlDbType.Image)
                par.Value = BinaryData
                cmdQuery.Parameters.Add(par)

                ' read is reused for the affected-row count. The function has no Return, so it
                ' gives back 0, the default Integer, on every path.
                read = cmdQuery.ExecuteNonQuery()
            End If

        Catch ex As Exception
            MessageBox.Show("InsertLogo : " & ex.Message)
        Finally
            ' If the file was missing, the connection and command were never created and are still
            ' Nothing, which is why each release is guarded.
            If Not cnnCONSOFT Is Nothing Then cnnCONSOFT.Close()
            If Not cmdQuery Is Nothing Then cmdQuery.Dispose()
            If Not cnnCONSOFT Is Nothing Then cnnCONSOFT.Dispose()
            ' Kill deletes the file in Finally whether or not the insert succeeded. Callers must
            ' therefore pass a file they can afford to lose.
            If IO.File.Exists(FileName) Then Kill(FileName)
        End Try
    End Function

    ''' <summary>
    ''' Sends the company key and message text to sp_CAP_UpdateMensaje_Recibo_Nomina_. Like
    ''' InsertLogo, it has no Return and so gives back 0 on every path.
    ''' </summary>
    Public Function UpdateMensajeRecibo(ByVal Mensaje As String,
                                        ByVal ClaveCompania As String,
                                            ByVal NombreCompania As String) As Integer
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_CAP_UpdateMensaje_Recibo_Nomina_"
            cmdQuery.Parameters.Add("@CLAVE_COMPANIA", ClaveCompania)
            cmdQuery.Parameters.Add("@mensaje", Mensaje)

            Dim row As Integer = cmdQuery.ExecuteNonQuery()

        Catch ex As Exception
            MessageBox.Show("UpdateMensajeRecibo : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If Not cmdQuery Is Nothing Then cmdQuery.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the receipt-message catalogue from a procedure that takes no parameters. On error it
    ''' returns Nothing after the MessageBox.
    ''' </summary>
    Public Shared Function GetCatalogoMensajeRecibos() As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_GRL_GetMensaje_Recibo_Nomina"

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("GetCatalogoMensajeRecibos : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If Not cmdQuery Is Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If Not adpDatos Is Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function



    ''' <summary>
    ''' Returns the IMSS quota catalogue unchanged from its procedure. Fill leaves the already open
    ''' connection open, so Finally closes it explicitly.
    ''' </summary>
    Public Shared Function GetCatalogoCuotasIMSS() As DataTable
        Dim tblCatalogo As New DataTable
        Dim cmdQuery As SqlClient.SqlCommand
        Dim cnnCONSOFT As SqlClient.SqlConnection
        Dim adpDatos As SqlClient.SqlDataAdapter
        Try

            cnnCONSOFT = New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnnCONSOFT.Open()

            cmdQuery = New SqlClient.SqlCommand
            cmdQuery.Connection = cnnCONSOFT
            cmdQuery.CommandType = CommandType.StoredProcedure
            cmdQuery.CommandText = "sp_GRL_CatalogoCuotasIMSS_"

            adpDatos = New SqlClient.SqlDataAdapter(cmdQuery)
            adpDatos.Fill(tblCatalogo)

            Return tblCatalogo
        Catch ex As Exception
            MessageBox.Show("GetCatalogoCuotasIMSS : " & ex.Message)
        Finally
            cnnCONSOFT.Close()
            If Not cmdQuery Is Nothing Then cmdQuery.Dispose()
            tblCatalogo.Dispose()
            If Not adpDatos Is Nothing Then adpDatos.Dispose()
            cnnCONSOFT.Dispose()
        End Try
    End Function
End Class
End Namespace
