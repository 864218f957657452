' Clase de ReciboNETCore: acceso a datos del libro "Bitacora" (una fila por archivo
' importado a eRecibos) que usan CLS_ReciboDAL.DepurateTable y CLS_BitacoraBAL.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports Campo = LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer.CLS_BitacoraInfo.DataBaseFieldName

Namespace DataLayer
    ''' <summary>
    ''' Lee y actualiza las filas de la bitácora de importación de recibos. La tabla es la de encabezado del libro
    ''' "Bitacora" (CLS_MAESTRA); sus columnas son las de CLS_BitacoraInfo.DataBaseFieldName.
    ''' </summary>
    Public Class CLS_BitacoraDAL

        ''' <summary>
        ''' Names the book in two places: CLS_MAESTRA uses it to find the header table, and
        ''' dbCONF_BLOQ uses it to match the folio row through des_bloq.
        ''' </summary>
        Public Const BookName As String = "Bitacora"
        ''' <summary>
        ''' Starts empty and is filled by the first TableName call. Later calls on the same instance
        ''' reuse it without querying CLS_MAESTRA again.
        ''' </summary>
        Private HeaderTableName As String = String.Empty

        Public Property ConnectionString As String

        ''' <summary>
        ''' The connection string comes from CONFIG only when it is present and not blank. Otherwise
        ''' the caller must set ConnectionString before any other call, because TableName and every
        ''' query read it.
        ''' </summary>
        Public Sub New()
            If CONFIG IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CONFIG.SystemConnectionString) Then
                ConnectionString = CONFIG.SystemConnectionString
            End If
        End Sub

        ''' <summary>
        ''' Looks up the header table of the book once per instance and caches it. It throws when
        ''' CLS_MAESTRA returns no name, so every query in the class fails early if the book is not
        ''' defined.
        ''' </summary>
        Private Function TableName() As String
            If String.IsNullOrWhiteSpace(HeaderTableName) Then
                Dim ObjDalCore As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}
                HeaderTableName = ObjDalCore.GetHeaderTableName(BookName)
                If String.IsNullOrWhiteSpace(HeaderTableName) Then Throw New Exception(String.Format("No existe el libro {0}", BookName))
            End If
            Return HeaderTableName
        End Function

        ''' <summary>
        ''' La fila de la bitácora con NUM_DOC = Id, o Nothing si no existe.
        ''' </summary>
        Public Function GetentityObject(ByVal Id As Integer) As CLS_BitacoraInfo
            Try
                ' Table and column names are placed in the SQL text because identifiers cannot be
                ' parameters. Only the document number travels as @Id.
                Dim Sql As String = String.Format("SELECT * FROM {0} WHERE {1} = @Id", TableName(), Campo.Id)
                Dim Tabla As New DataTable
                Using Conexion As New SqlConnection(ConnectionString)
                    Using Comando As New SqlCommand(Sql, Conexion)
                        Comando.Parameters.AddWithValue("@Id", Id)
                        Using Adaptador As New SqlDataAdapter(Comando)
                            ' Fill opens and closes the connection itself, which is why this
                            ' method never calls Open.
                            Adaptador.Fill(Tabla)
                        End Using
                    End Using
                End Using
                ' A missing document gives Nothing instead of an exception, so callers must check
                ' for Nothing.
                If Tabla.Rows.Count = 0 Then Return Nothing
                Return GetentityObject(Tabla.Rows(0))
            Catch ex As Exception
                ' Only the message of the caught exception is kept, prefixed with the method name.
                ' The new exception does not carry the original one as its inner exception.
                Throw New Exception(String.Format("CLS_BitacoraDAL.GetentityObject: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Maps one row to the entity through Valor. Any column that is missing from the row or
        ''' holds NULL gets the default shown here, so a partial SELECT still maps.
        ''' </summary>
        Public Function GetentityObject(ByVal Row As DataRow) As CLS_BitacoraInfo
            Dim Info As New CLS_BitacoraInfo
            Info.Id = Valor(Row, Campo.Id, 0)
            Info.NombreArchivo = Valor(Row, Campo.NombreArchivo, String.Empty)
            Info.FechaImportacion = Valor(Row, Campo.FechaImportacion, Date.MinValue)
            Info.FechaGeneracion = Valor(Row, Campo.FechaGeneracion, Date.MinValue)
            Info.NumRegistros = Valor(Row, Campo.NumRegistros, 0)
            Info.NumRecibos = Valor(Row, Campo.NumRecibos, 0)
            Info.NumRecinosGenerados = Valor(Row, Campo.NumRecinosGenerados, 0)
            Info.Completo = Valor(Row, Campo.Completo, False)
            Info.Descripcion = Valor(Row, Campo.Descripcion, String.Empty)
            Info.HasError = Valor(Row, Campo.HasError, False)
            Return Info
        End Function

        ''' <summary>
        ''' Returns PorOmision when the column is absent or DBNull, and the raw value otherwise. For
        ''' example, a NULL FechaGeneracion becomes Date.MinValue, and Fecha turns that back into
        ''' NULL when the entity is saved.
        ''' </summary>
        Private Shared Function Valor(ByVal Row As DataRow, ByVal Columna As String, ByVal PorOmision As Object) As Object
            If Not Row.Table.Columns.Contains(Columna) OrElse IsDBNull(Row(Columna)) Then Return PorOmision
            Return Row(Columna)
        End Function

        ''' <summary>
        ''' Escribe en la fila NUM_DOC = Info.Id los contadores, fechas y banderas de la bitácora.
        ''' </summary>
        Public Function Update(ByVal Info As CLS_BitacoraInfo) As Integer
            Try
                Dim Sql As New Text.StringBuilder
                ' The SET clause writes every field. The Info passed in should therefore be fully
                ' loaded, for example from GetentityObject, or its empty values overwrite the
                ' stored ones.
                Sql.AppendFormat("UPDATE {0} SET ", TableName())
                Sql.AppendFormat("{0} = @NombreArchivo, {1} = @FechaImportacion, {2} = @FechaGeneracion, ", Campo.NombreArchivo, Campo.FechaImportacion, Campo.FechaGeneracion)
                Sql.AppendFormat("{0} = @NumRegistros, {1} = @NumRecibos, {2} = @NumRecinosGenerados, ", Campo.NumRegistros, Campo.NumRecibos, Campo.NumRecinosGenerados)
                Sql.AppendFormat("{0} = @Completo, {1} = @Descripcion, {2} = @HasError ", Campo.Completo, Campo.Descripcion, Campo.HasError)
                Sql.AppendFormat("WHERE {0} = @Id", Campo.Id)
                Using Conexion As New SqlConnection(ConnectionString)
                    Using Comando As New SqlCommand(Sql.ToString, Conexion)
                        ' The WHERE clause matches on Info.Id, passed here as @Id.
                        Parametros(Comando, Info, Info.Id)
                        Conexion.Open()
                        ' Returns the number of rows changed. It is 0, not an error, when no row
                        ' has that NUM_DOC.
                        Return Comando.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_BitacoraDAL.Update: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' El siguiente número de documento del libro: su folio actual en dbCONF_BLOQ, o el mayor NUM_DOC más uno.
        ''' </summary>
        Public Function GetNextId() As Integer
            Try
                ' The folio in dbCONF_BLOQ takes priority. If fol_act is 17, the result is 17. If
                ' fol_act is NULL, 0 or has no row, the second query runs instead: a largest
                ' NUM_DOC of 41 gives 42, and an empty table gives 1.
                Using Conexion As New SqlConnection(ConnectionString)
                    Conexion.Open()
                    Using Comando As New SqlCommand("SELECT fol_act FROM dbCONF_BLOQ WHERE des_bloq = @Libro", Conexion)
                        Comando.Parameters.AddWithValue("@Libro", BookName)
                        Dim Folio As Object = Comando.ExecuteScalar()
                        If Folio IsNot Nothing AndAlso Not IsDBNull(Folio) AndAlso CInt(Folio) > 0 Then Return CInt(Folio)
                    End Using
                    Using Comando As New SqlCommand(String.Format("SELECT ISNULL(MAX({0}), 0) + 1 FROM {1}", Campo.Id, TableName()), Conexion)
                        Return CInt(Comando.ExecuteScalar())
                    End Using
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_BitacoraDAL.GetNextId: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Agrega la fila con el siguiente número de documento (GetNextId), avanza el folio del libro y devuelve el número.
        ''' </summary>
        Public Function Insert(ByVal Info As CLS_BitacoraInfo) As Integer
            Try
                ' The number is read by a separate GetNextId call on its own connection, before
                ' the INSERT batch below is sent.
                Dim Id As Integer = GetNextId()
                Dim Sql As New Text.StringBuilder
                ' CVE_ENC, the header key, receives the same value as NUM_DOC. That is why @Id
                ' appears twice in VALUES.
                Sql.AppendFormat("INSERT INTO {0} (CVE_ENC, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}) ", TableName(), Campo.Id, Campo.NombreArchivo, Campo.FechaImportacion, Campo.FechaGeneracion,
                                 Campo.NumRegistros, Campo.NumRecibos, Campo.NumRecinosGenerados, Campo.Completo, Campo.Descripcion, Campo.HasError)
                Sql.Append("VALUES (@Id, @Id, @NombreArchivo, @FechaImportacion, @FechaGeneracion, @NumRegistros, @NumRecibos, @NumRecinosGenerados, @Completo, @Descripcion, @HasError); ")
                ' The insert and the folio update run in the same batch. After inserting 17,
                ' fol_act is 18, so the next GetNextId returns 18.
                Sql.Append("UPDATE dbCONF_BLOQ SET fol_act = @Id + 1 WHERE des_bloq = @Libro")
                Using Conexion As New SqlConnection(ConnectionString)
                    Using Comando As New SqlCommand(Sql.ToString, Conexion)
                        Parametros(Comando, Info, Id)
                        Comando.Parameters.AddWithValue("@Libro", BookName)
                        Conexion.Open()
                        Comando.ExecuteNonQuery()
                    End Using
                End Using
                ' Info.Id is assigned only after the batch has run. If the batch fails, Info keeps
                ' its previous Id.
                Info.Id = Id
                Return Id
            Catch ex As Exception
                Throw New Exception(String.Format("CLS_BitacoraDAL.Insert: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Shared by Insert and Update, so the parameter names here must match the placeholders in
        ''' both SQL strings. Strings that are Nothing are sent as empty text rather than NULL.
        ''' </summary>
        Private Shared Sub Parametros(ByVal Comando As SqlCommand, ByVal Info As CLS_BitacoraInfo, ByVal Id As Integer)
            Comando.Parameters.AddWithValue("@NombreArchivo", If(Info.NombreArchivo, String.Empty))
            Comando.Parameters.AddWithValue("@FechaImportacion", Fecha(Info.FechaImportacion))
            Comando.Parameters.AddWithValue("@FechaGeneracion", Fecha(Info.FechaGeneracion))
            Comando.Parameters.AddWithValue("@NumRegistros", Info.NumRegistros)
            Comando.Parameters.AddWithValue("@NumRecibos", Info.NumRecibos)
            Comando.Parameters.AddWithValue("@NumRecinosGenerados", Info.NumRecinosGenerados)
            Comando.Parameters.AddWithValue("@Completo", Info.Completo)
            Comando.Parameters.AddWithValue("@Descripcion", If(Info.Descripcion, String.Empty))
            Comando.Parameters.AddWithValue("@HasError", Info.HasError)
            Comando.Parameters.AddWithValue("@Id", Id)
        End Sub

        ''' <summary>
        ''' Date.MinValue means "no date" and is stored as NULL. This is the reverse of Valor, which
        ''' reads NULL back as Date.MinValue.
        ''' </summary>
        Private Shared Function Fecha(ByVal Valor As Date) As Object
            If Valor = Date.MinValue Then Return DBNull.Value
            Return Valor
        End Function

    End Class
End Namespace
