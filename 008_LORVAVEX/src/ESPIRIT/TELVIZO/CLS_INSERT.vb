' Writes product, stock-history, warehouse-control, exit-reason and bottle-movement records to the
' database reached through gCONFIG.CONN_STRING_SIST. Every shared method follows one pattern: open
' its own connection, build a single command, bind the caller's values as parameters, run it with
' ExecuteScalar and discard the result. The first five methods call stored procedures, while the
' three ActualizaMovimientoBar methods run an inline UPDATE on dbENC32. No state is shared between
' methods and none returns a value. Exceptions are caught and shown in a message box instead of
' being rethrown, and calls made in sequence are not wrapped in a transaction.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Namespace ESPIRIT.TELVIZO
Public Class CLS_INSERT
    ''' <summary>
    ''' Parameters are untyped Objects, so Parameters.Add(name, value) infers each SQL type from the
    ''' runtime value: a Decimal COSTO binds as decimal and a String PRODUCTO binds as nvarchar.
    ''' </summary>
    Public Shared Function InsertProductos(CLAVE_PRODUCTO, CATEGORIA, PRODUCTO, CAPACIDAD, UM, COSTO, ALMACEN, Stock, CBarra)
        Dim cn As SqlConnection
        Dim cmd10 As SqlCommand

        Try
            ' Each call opens a new connection and closes it in Finally. ADO.NET pooling reuses
            ' physical connections when the connection string is identical.
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.StoredProcedure
            cmd10.CommandText = "sp_CAT_InsertProductos_"


            cmd10.Parameters.Add("@CLAVE_PRODUCTO", CLAVE_PRODUCTO)
            cmd10.Parameters.Add("@CATEGORIA", CATEGORIA)
            cmd10.Parameters.Add("@PRODUCTO", PRODUCTO)
            cmd10.Parameters.Add("@CAPACIDAD", CAPACIDAD)
            cmd10.Parameters.Add("@UM", UM)
            cmd10.Parameters.Add("@COSTO", COSTO)
            cmd10.Parameters.Add("@ALMACEN", ALMACEN)
            cmd10.Parameters.Add("@Stock", Stock)
            cmd10.Parameters.Add("@CBarra", CBarra)


            ' ExecuteScalar returns the first column of the first row, if there is one. That value
            ' is ignored here, so the procedure runs only for its side effects.
            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("InsertProductos : " & ex.Message)
        Finally
            ' cn and cmd10 have no initializer and stay Nothing if construction or Open throws
            ' first, so each is checked before Close and Dispose.
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Sends the product key, date and stock value to the history procedure, with the same open,
    ''' bind, execute and close cycle as InsertProductos.
    ''' </summary>
    Public Shared Function InsertHistorialStock(CLAVE_PRODUCTO, FECHA, STOCKING)
        Dim cn As SqlConnection
        Dim cmd10 As SqlCommand

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.StoredProcedure
            cmd10.CommandText = "sp_CAT_InsertHistorialStock_"


            cmd10.Parameters.Add("@CLAVE_PRODUCTO", CLAVE_PRODUCTO)
            cmd10.Parameters.Add("@FECHA", FECHA)
            cmd10.Parameters.Add("@STOCKING", STOCKING)


            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("InsertHistorialStock : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Records a product key and date through the warehouse-control procedure.
    ''' </summary>
    Public Shared Function InsertControlAlmacen(CLAVE_PRODUCTO, FECHA)
        Dim cn As SqlConnection
        Dim cmd10 As SqlCommand

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.StoredProcedure
            cmd10.CommandText = "sp_CAT_InsertControlAlmacen_"


            cmd10.Parameters.Add("@CLAVE_PRODUCTO", CLAVE_PRODUCTO)
            cmd10.Parameters.Add("@FECHA", FECHA)
            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("InsertControlAlmacen : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function
    Public Shared Function DescuentaAlmacen(CLAVE_PRODUCTO)
        Dim cn As SqlConnection
        Dim cmd10 As SqlCommand

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.StoredProcedure
            cmd10.CommandText = "sp_CAT_DescuentaAlmacen_"

            cmd10.Parameters.Add("@CLAVE", CLAVE_PRODUCTO)

            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("InsertControlAlmacen : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    Public Shared Function InsertaMotivoSalida(CLAVE_PRODUCTO, MOTIVO, DESCSALIDA)
        Dim cn As SqlConnection
        Dim cmd10 As SqlCommand

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.StoredProcedure
            cmd10.CommandText = "sp_CAT_InsertaMotivoSalida_"

            cmd10.Parameters.Add("@CLAVE", CLAVE_PRODUCTO)
            cmd10.Parameters.Add("@MOTIVO", MOTIVO)
            cmd10.Parameters.Add("@DESCSALIDA", DESCSALIDA)

            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("InsertControlAlmacen : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Moves one bottle row from MOVANTERIOR to MOVIMIENTO. The row must still carry the previous
    ''' movement, so a row already changed by another call is left alone.
    ''' </summary>
    Public Shared Function ActualizaMovimientoBarBCD_(CLAVE_PRODUCTO, MOVIMIENTO, BOTELLA, MOVANTERIOR)
        Dim cmd10 As SqlCommand
        Dim cn As SqlConnection

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.Text
            ' Clears ClaveMotivo to an empty string, so an exit reason left from an earlier
            ' movement does not stay attached after this change.
            cmd10.CommandText = "UPDATE dbENC32 SET TipoMov = @TipoMov, ClaveMotivo = '' WHERE Clave = @Clave AND NoBotella = @NoBotella AND TipoMov = @MovAnterior "
            ' .trim is late bound on an Object. A Nothing argument therefore throws, and the Catch
            ' block reports it. For example, " X " becomes "X" before it is bound.
            cmd10.Parameters.AddWithValue("@TipoMov", "" & MOVIMIENTO.trim)
            cmd10.Parameters.AddWithValue("@Clave", "" & CLAVE_PRODUCTO.trim)
            ' BOTELLA is not trimmed, but concatenating it with "" turns any value into text. For
            ' example, 12 is sent as "12" and Nothing is sent as "".
            cmd10.Parameters.AddWithValue("@NoBotella", "" & BOTELLA)
            cmd10.Parameters.AddWithValue("@MovAnterior", "" & MOVANTERIOR.trim)

            ' If no row matches Clave, NoBotella and the previous TipoMov, the UPDATE affects zero
            ' rows and raises no error, so the caller gets no sign that nothing changed.
            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("ActualizaMovimientoBarBCD_ : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same conditional move as ActualizaMovimientoBarBCD_, but it also writes the exit reason key
    ''' (SALIDA) and the free-text comment (COMENTARIO) on the same row.
    ''' </summary>
    Public Shared Function ActualizaMovimientoBarE_(CLAVE_PRODUCTO, MOVIMIENTO, BOTELLA, MOVANTERIOR, SALIDA, COMENTARIO)
        Dim cmd10 As SqlCommand
        Dim cn As SqlConnection

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.Text
            ' ClaveMotivo and DescSalida are set in the same statement as TipoMov, so the new
            ' movement and its reason are written together.
            cmd10.CommandText = "UPDATE dbENC32 SET TipoMov = @TipoMov, ClaveMotivo = @ClaveMotivo, DescSalida = @DescSalida WHERE Clave = @Clave AND NoBotella = @NoBotella AND TipoMov = @MovAnterior "
            cmd10.Parameters.AddWithValue("@TipoMov", "" & MOVIMIENTO.trim)
            cmd10.Parameters.AddWithValue("@ClaveMotivo", "" & SALIDA.trim)
            cmd10.Parameters.AddWithValue("@DescSalida", "" & COMENTARIO.trim)
            cmd10.Parameters.AddWithValue("@Clave", "" & CLAVE_PRODUCTO.trim)
            cmd10.Parameters.AddWithValue("@NoBotella", "" & BOTELLA)
            cmd10.Parameters.AddWithValue("@MovAnterior", "" & MOVANTERIOR.trim)

            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("ActualizaMovimientoBarE_ : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs the same UPDATE and parameter binding as ActualizaMovimientoBarBCD_; only the caption
    ''' of its error message is different.
    ''' </summary>
    Public Shared Function ActualizaMovimientoBarA_(CLAVE_PRODUCTO, MOVIMIENTO, BOTELLA, MOVANTERIOR)
        Dim cmd10 As SqlCommand
        Dim cn As SqlConnection

        Try
            cn = New SqlConnection(gCONFIG.CONN_STRING_SIST)

            cn.Open()


            cmd10 = New SqlCommand
            cmd10.Connection = cn
            cmd10.CommandType = CommandType.Text
            cmd10.CommandText = "UPDATE dbENC32 SET TipoMov = @TipoMov, ClaveMotivo = '' WHERE Clave = @Clave AND NoBotella = @NoBotella AND TipoMov = @MovAnterior "
            cmd10.Parameters.AddWithValue("@TipoMov", "" & MOVIMIENTO.trim)
            cmd10.Parameters.AddWithValue("@Clave", "" & CLAVE_PRODUCTO.trim)
            cmd10.Parameters.AddWithValue("@NoBotella", "" & BOTELLA)
            cmd10.Parameters.AddWithValue("@MovAnterior", "" & MOVANTERIOR.trim)

            ' As in the other movement updates, a stale MOVANTERIOR matches nothing and the call
            ' finishes without any error message.
            cmd10.ExecuteScalar()

        Catch ex As Exception
            MessageBox.Show("ActualizaMovimientoBarA_ : " & ex.Message)
        Finally
            If cn IsNot Nothing Then cn.Close()
            If cmd10 IsNot Nothing Then cmd10.Dispose()
            If cn IsNot Nothing Then cn.Dispose()
        End Try

    End Function


End Class
End Namespace
