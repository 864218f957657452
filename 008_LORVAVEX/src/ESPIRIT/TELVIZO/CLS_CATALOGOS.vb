' Reads catalog and lookup data from the database for the forms. Each shared method opens its own
' connection from gCONFIG, runs one stored procedure or SQL text, and returns either a filled
' DataTable or a single scalar. No state is shared between calls, so they can be made in any
' order. On an exception, each method shows the message in a MessageBox and leaves the Try without
' a Return. The caller then gets Nothing, or 0 from GetNivelUsuario_, and must check for it.
Imports System.Data.SqlClient

Namespace ESPIRIT.TELVIZO
Public Class CLS_CATALOGOS
    ''' <summary>
    ''' Fills a table from sp_CAT_Productos_, which takes no parameters. The columns are whatever
    ''' that procedure returns.
    ''' </summary>
    Public Shared Function GetCatalogoProductos() As DataTable
        Dim oConn As SqlConnection
        Dim Adapter As SqlDataAdapter
        Dim oCmd As SqlCommand
        Dim oDt As New DataTable
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.CommandText = "sp_CAT_Productos_"
            Adapter = New SqlDataAdapter(oCmd)
            ' Fill leaves an already open connection open. An empty result set gives a table with
            ' columns but no rows.
            Adapter.Fill(oDt)

            Return oDt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoProductos : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oDt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetCatalogoProductos, but reads sp_CAT_Almacenes_.
    ''' </summary>
    Public Shared Function GetCatalogoAlmecenes() As DataTable
        Dim oConn As SqlConnection
        Dim Adapter As SqlDataAdapter
        Dim oCmd As SqlCommand
        Dim oDt As New DataTable
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.CommandText = "sp_CAT_Almacenes_"
            Adapter = New SqlDataAdapter(oCmd)
            Adapter.Fill(oDt)

            Return oDt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoAlmecenes : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oDt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, but reads sp_CAT_Motivos_.
    ''' </summary>
    Public Shared Function GetCatalogoMotivos() As DataTable
        Dim oConn As SqlConnection
        Dim Adapter As SqlDataAdapter
        Dim oCmd As SqlCommand
        Dim oDt As New DataTable
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.CommandText = "sp_CAT_Motivos_"
            Adapter = New SqlDataAdapter(oCmd)
            Adapter.Fill(oDt)

            Return oDt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoAlmecenes : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oDt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, but reads sp_CAT_TiposEntradaAlmacen_.
    ''' </summary>
    Public Shared Function GetCatalogoTiposEntradaAlmacen() As DataTable
        Dim oConn As SqlConnection
        Dim Adapter As SqlDataAdapter
        Dim oCmd As SqlCommand
        Dim oDt As New DataTable
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.CommandText = "sp_CAT_TiposEntradaAlmacen_"
            Adapter = New SqlDataAdapter(oCmd)
            Adapter.Fill(oDt)

            Return oDt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoAlmecenes : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oDt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            oConn.Dispose()
        End Try
    End Function
    Public Shared Function GetMovimientoMaximoProducto(Codigo) As String
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.StoredProcedure
            oCmd.CommandText = "sp_Get_MovimientoMaximoProducto_"
            oCmd.Parameters.Add("@CODIGO", Codigo)
            Dim Movimiento As String = oCmd.ExecuteScalar

            Return Movimiento
        Catch ex As Exception
            MessageBox.Show("GetMovimientoMaximoProducto : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oConn.Dispose()
        End Try
    End Function
    Public Shared Function GetLlenaDescripcion(CLAVE) As String
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.Text
            ' Builds one display string from three parts, each joined by three tab characters
            ' (Chr(9)): Categoria, then Producto, then Capacidad as text with UMedida appended
            ' directly. For example, capacity 750 with unit ML ends the string with "750ML".
            oCmd.CommandText = "select (Categoria + '" + Chr(9) + Chr(9) + Chr(9) + "' + Producto + '" + Chr(9) + Chr(9) + Chr(9) + "' + CONVERT(nvarchar(10),Capacidad) + UMedida) from dbENC28 WHERE NUM_DOC > 0 AND ClaveProducto = @CLAVE"
            ' Only characters 2 through 5 of CLAVE are matched, so "A1234B" looks up "1234". Mid
            ' returns fewer characters when CLAVE is shorter.
            oCmd.Parameters.AddWithValue("@CLAVE", "" & Mid(CLAVE, 2, 4))
            Dim Descripcion As String = oCmd.ExecuteScalar

            Return Descripcion
        Catch ex As Exception
            MessageBox.Show("GetLlenaDescripcion : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oConn.Dispose()
        End Try
    End Function
    Public Shared Function GetCatalogoParaCorrecion() As DataTable
        Dim oConn As SqlConnection
        Dim Adapter As SqlDataAdapter
        Dim oCmd As SqlCommand
        Dim oDt As New DataTable
        Try
            ' Shows the wait cursor while the join runs. The Finally block restores it on both the
            ' success and the error path.
            Cursor.Current = Cursors.WaitCursor

            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.Text
            ' Joins each movement in dbENC32 to its product and movement type. The left join on
            ' dbENC33 keeps movements with no matching motive, leaving SALIDA null. Newest
            ' movements come first.
            oCmd.CommandText = "select P.ClaveProducto,P.Producto,MB.Fecha,MB.TipoMov,S.Descripcion,MB.NoBotella,MB.ClaveMotivo,MS.Descripcion as SALIDA, MB.DescSalida as COMENTARIO from dbENC28 P inner join dbENC32 MB on P.ClaveProducto = MB.Clave inner join dbENC34 S on MB.TipoMov = S.ClaveMedida left join dbENC33 MS on MB.ClaveMotivo = MS.ClaveMotivo WHERE MB.NUM_DOC > 0 order by MB.Fecha desc"
            Adapter = New SqlDataAdapter(oCmd)
            Adapter.Fill(oDt)
            Cursor.Current = Cursors.Default

            Return oDt
        Catch ex As Exception
            MessageBox.Show("GetCatalogoParaCorrecion : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oDt.Dispose()
            If Adapter IsNot Nothing Then Adapter.Dispose()
            oConn.Dispose()
        End Try
    End Function
    Public Shared Function GetNivelUsuario_(USUARIO) As Integer
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Try
            ' Uses CONN_STRING_PASS instead of CONN_STRING_SIST, so this lookup runs against a
            ' different connection than the other methods.
            oConn = New SqlConnection(gCONFIG.CONN_STRING_PASS)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.Text
            oCmd.CommandText = "select NIVEL from dbTABPASS where INICPW=@USUARIO"
            oCmd.Parameters.AddWithValue("@USUARIO", "" & USUARIO)

            ' When no row matches USUARIO, ExecuteScalar returns Nothing, and converting it to
            ' Integer gives 0.
            Dim NIVEL As Integer = oCmd.ExecuteScalar

            Return NIVEL
        Catch ex As Exception
            MessageBox.Show("GetNivelUsuario_ : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oConn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Checks whether a movement with the same product, movement type and bottle number already
    ''' exists before an edit is saved.
    ''' </summary>
    Public Shared Function ValidaAlEditarExistencia(CLAVE, TIPOMOV, NOBOTELLA) As String
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.Text
            ' 'YA EXISTE' comes back when a matching row has non-null TipoMov, Clave and
            ' NoBotella. When no row matches, ExecuteScalar yields Nothing rather than 'NO
            ' EXISTE'.
            oCmd.CommandText = "select CASE WHEN TipoMov+Clave+(CONVERT(nvarchar(3),NoBotella)) is not null THEN 'YA EXISTE' ELSE 'NO EXISTE' END from dbENC32  where Clave = @CLAVE and TipoMov = @TIPOMOV and NoBotella = @NOBOTELLA "
            ' The parameters are untyped, so Trim is a late-bound call. CLAVE and TIPOMOV are
            ' trimmed, but NOBOTELLA is passed as given.
            oCmd.Parameters.AddWithValue("@CLAVE", "" & CLAVE.trim)
            oCmd.Parameters.AddWithValue("@TIPOMOV", "" & TIPOMOV.trim)
            oCmd.Parameters.AddWithValue("@NOBOTELLA", "" & NOBOTELLA)
            Dim DUPLICADO As String = oCmd.ExecuteScalar

            Return DUPLICADO
        Catch ex As Exception
            MessageBox.Show("ValidaAlEditarExistencia : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oConn.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Same check as ValidaAlEditarExistencia, narrowed to rows whose ClaveMotivo equals the
    ''' trimmed SALIDA.
    ''' </summary>
    Public Shared Function ValidaAlEditarExistencia_E_(CLAVE, TIPOMOV, NOBOTELLA, SALIDA) As String
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Try
            oConn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            oConn.Open()

            oCmd = New SqlCommand
            oCmd.Connection = oConn
            oCmd.CommandType = CommandType.Text
            oCmd.CommandText = "select CASE WHEN TipoMov+Clave+(CONVERT(nvarchar(3),NoBotella)) is not null THEN 'YA EXISTE' ELSE 'NO EXISTE' END from dbENC32  where Clave = @CLAVE and TipoMov = @TIPOMOV and NoBotella = @NOBOTELLA AND ClaveMotivo = @SALIDA "
            oCmd.Parameters.AddWithValue("@CLAVE", "" & CLAVE.trim)
            oCmd.Parameters.AddWithValue("@TIPOMOV", "" & TIPOMOV.trim)
            oCmd.Parameters.AddWithValue("@NOBOTELLA", "" & NOBOTELLA)
            oCmd.Parameters.AddWithValue("@SALIDA", "" & SALIDA.trim)
            Dim DUPLICADO As String = oCmd.ExecuteScalar

            Return DUPLICADO
        Catch ex As Exception
            MessageBox.Show("ValidaAlEditarExistencia : " & ex.Message)
        Finally
            oConn.Close()
            If oCmd IsNot Nothing Then oCmd.Dispose()
            oConn.Dispose()
        End Try
    End Function


End Class
End Namespace
