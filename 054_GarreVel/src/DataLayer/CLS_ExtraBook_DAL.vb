Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports System.Data.SqlClient

Namespace DataLayer

Public Class CLS_ExtraBook_DAL

    ''' <summary>
    ''' Verifica si existe la tabla en la base de datos
    ''' </summary>
    ''' <remarks>Busca la tabla de usuario en sys.objects bajo el esquema dbo</remarks>
    Public Function ExistTable(TableName As String) As Boolean
        Try
            Dim sbExist As New StringBuilder
            ' Only user tables (type 'U') in the dbo schema count. A view, or a table in another
            ' schema, gives False.
            sbExist.AppendFormat("SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[{0}]') AND type in (N'U')", TableName)
            If SqlHelper.ExecuteDatatable(sbExist.ToString, CONFIG.SystemConnectionString).Rows.Count > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw New Exception(String.Format("ExistTable:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' A table with this name that is not registered in the book dictionary is renamed with the
    ''' _TMP suffix. This frees the name and keeps the data for CopyEstructureData. Registered
    ''' tables are left alone.
    ''' </summary>
    Public Sub ValideExistBook(TableName As String)
        Try
            'VALIDAMOS SI EXISTE LA TABLA EN LA BASE DE DATOS
            If SqlHelper.ExecuteDatatable(String.Format("Select * from information_schema.tables where Table_Name = '{0}'", TableName), CONFIG.SystemConnectionString).Rows.Count > 0 Then
                'VALIDAMOS SI ESE REGISTRO EXISTE EN EL DICCIONARIO, EXISTE HAY QUE ELIMINARLA Y MANTENER ESTA, NO EXISTE SOLO HAY QUE CAMBIAR EL NOMBRE DE LA TABLA EXISTENTE A ORIGINAL
                If Not CheckExistBook(TableName) Then
                    'RENOMBRAMOS A LA TABLA LA TABLA CON EL NOMBRE DEL CATALOGO + _TMP
                    ChangeNameTable(TableName)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("ValideExistBook:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Validar si existe la tabla y ver si ese registro existe en el diccionario
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <returns>TRUE si existe en el diccionario / Falase NO existe en el diccionario</returns>
    ''' <remarks></remarks>
    Public Function CheckExistBook(TableName As String) As Boolean
        Try
            ' When the table does not exist, no Return runs and the function gives the Boolean
            ' default, False.
            If SqlHelper.TableExists(TableName, CONFIG.SystemConnectionString) Then
                ' A table counts as registered when its name is a dbmaestra.TAB_ENC joined to a
                ' dbconf_bloq row.
                If SqlHelper.ExecuteDatatable(String.Format("select * from dbconf_bloq inner join dbmaestra on dbmaestra.cve_bloq = dbconf_bloq.cve_bloq where dbmaestra.TAB_ENC = '{0}' ", TableName), CONFIG.SystemConnectionString).Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("CheckExistBook:{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Renombra la tabla agregando el sufijo OLD o _TMP
    ''' </summary>
    ''' <param name="BookName"></param>
    ''' <remarks></remarks>
    Public Sub ChangeNameTable(BookName As String, Optional OldTable As Boolean = False)
        Try
            ' Example: "Nomina" becomes "Nomina_TMP", and with OldTable "Nomina_TMP" becomes
            ' "Nomina_TMPOLD". sp_rename raises an error if the new name is already taken.
            SqlHelper.ExecuteNonQuery(String.Format("EXEC sp_rename '{0}', '{0}{1}'; ", BookName, IIf(OldTable, "OLD", "_TMP")).ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("ChangeNameTable:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Cuando se cambia el nombre de la tabla, no transpasa la información del libro con respecto a las estructuras, por eso se realiza el proceso de transpaso de la estructura 
    ''' y datos, separando los campos del libro
    ''' </summary>
    ''' <param name="TableName"></param>
    ''' <remarks></remarks>
    Public Sub CopyEstructureData(TableName As String, FieldIdentiy As String)
        ' Copies the rows of TableName_TMP into the book's header table and adds the book fields
        ' CVE_BLOQ, FHA_ALTA, USUARIO and NUM_DOC. NUM_DOC takes its values from the FieldIdentiy
        ' column. Every column of the _TMP table must exist under the same name in the header
        ' table.
        Try
            If ExistTable(String.Format("{0}_TMP", TableName)) Then
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0}_TMP", TableName), CONFIG.SystemConnectionString)
                ' An empty _TMP table copies nothing and keeps its name.
                If dt.Rows.Count <> 0 Then
                    Dim Fields As String = String.Empty
                    For Each Field As DataColumn In dt.Columns
                        Fields += IIf(Fields.Length > 0, ",", "")
                        Fields += Field.ColumnName
                    Next
                    'OBTENER EL HEADERTABLENAME, EL ID DEL LIBRO EL USUARIO CREADOR
                    Dim ClsBook As New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}
                    Dim HeaderTableName As String = ClsBook.GetHeaderTableName(TableName)
                    Dim BookId As Integer = ClsBook.GetBookIdbyTableName(TableName)

                    ' The folio update and the rename run only when at least one row was inserted.
                    If SqlHelper.ExecuteNonQuery(String.Concat(String.Empty &
                                                String.Format("INSERT INTO {0}(CVE_BLOQ, FHA_ALTA, USUARIO,NUM_DOC,{1})", HeaderTableName, Fields),
                                                String.Format("SELECT {0},GETDATE(),'{1}', {3},{4} FROM {2}_TMP", BookId, gUsuario.Login, TableName, FieldIdentiy, Fields)).ToString, CONFIG.SystemConnectionString) > 0 Then
                        ' FOL_ACT is set one past the highest NUM_DOC so the next folio follows
                        ' the copied rows. Example: if the highest copied NUM_DOC is 57, FOL_ACT
                        ' becomes 58.
                        SqlHelper.ExecuteNonQuery(String.Format("DECLARE @NUM_DOC INT; " &
                                                                " SELECT TOP 1@NUM_DOC = NUM_DOC FROM {0} ORDER BY NUM_DOC DESC; " &
                                                                "UPDATE DBCONF_BLOQ SET FOL_ACT = (@NUM_DOC + 1) WHERE CVE_BLOQ = {1}", HeaderTableName, BookId).ToString, CONFIG.SystemConnectionString)
                        ' After the rename the source data stays under the OLD suffix. ExistTable
                        ' on _TMP then returns False, so a second call copies nothing.
                        ChangeNameTable(String.Format("{0}_TMP", TableName), True)
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("ChangeNameTable:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Agrega columnas para guardar imagenes en el libro importador de recibos de nomina
    ''' </summary>
    ''' <param name="iColumnName"></param>
    ''' <param name="iBookName"></param>
    ''' <remarks></remarks>
    Public Sub AddColumnImage(iColumnName As String, iBookName As String)
        Try
            ' Cambio en la creación de libros adicionales. Se requiere que el nombre físico de esos libros
            ' adicionales ahora delega la responabilidad en el eBOOK. Se agregar el prefijo del usuario y compañía.
            ' La compañía será determinada por el ID, el usuario no influye en su determinación. Sin embargo, puede
            ' que existan libros creados antes de que este cambio se haya realizado. En esa caso el prefijo no aplica y
            ' se debe usar el que venga como parámetro.
            Dim tableName As String
            ' A physical table with the given name is used as given. Otherwise the book's header
            ' table name is resolved.
            If SqlHelper.TableExists(iBookName, CONFIG.SystemConnectionString) Then tableName = iBookName Else tableName = Functions.GetHeaderTableName(iBookName, CONFIG.SystemConnectionString)
            Dim sb As New StringBuilder
            ' IF NOT EXISTS makes repeated calls do nothing once the column exists. The lookup
            ' matches on table name only, not schema.
            sb.AppendFormat("IF NOT EXISTS (SELECT column_name FROM information_schema.columns WHERE table_name = '{0}' AND column_name = '{1}') ", tableName, iColumnName)
            sb.AppendFormat(" ALTER TABLE {0} ADD {1} IMAGE", tableName, iColumnName)
            SqlHelper.ExecuteNonQuery(sb.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("AddColumnImage:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza las columnas de imagenes del libro importador de recibos de nomina
    ''' </summary>
    ''' <param name="ListImages"></param>
    ''' <param name="KeyParam">Llave de dos valores, Columna del Libro sobre el valor correspondiente
    ''' Ejmp: T_ID_RECIBO_FSCL = 2
    ''' El valor debe ir en formato string y se coloca en la condición tal como viene </param>
    ''' <remarks></remarks>
    Public Sub UpdateSingColumn(ListImages As Dictionary(Of String, Byte()), BookName As String, KeyParam As Dictionary(Of String, String))
        Dim oConnection As SqlConnection = Nothing
        Dim oCommand As SqlCommand = Nothing
        Try
            ' With ListImages Nothing or empty, nothing runs and no connection is opened.
            If ListImages IsNot Nothing AndAlso ListImages.Count > 0 Then
                Dim sbValueImages As New StringBuilder
                Dim WhereParam As String = String.Empty
                Dim Count As Integer = 0

                ' Key entries are joined with AND and their values are inserted unquoted. A string
                ' key must therefore carry its own quotes. An empty KeyParam leaves WHERE with no
                ' condition, and the statement fails.
                For Each Key As KeyValuePair(Of String, String) In KeyParam
                    WhereParam += IIf(WhereParam.Length > 0, " AND ", "")
                    WhereParam += String.Format("{0} = {1}", Key.Key, Key.Value)
                Next
                For Each Imagen As KeyValuePair(Of String, Byte()) In ListImages
                    ' Each column name is also its parameter name, so it must be a valid
                    ' identifier. Example: key "Logo" gives "Logo = @Logo".
                    sbValueImages.AppendLine(IIf(sbValueImages.ToString.Length > 0, ",", ""))
                    sbValueImages.AppendFormat("{0} = @{0}", Imagen.Key, Count)
                    Count += 1
                Next

                ' Cambio en la creación de libros adicionales. Se requiere que el nombre físico de esos libros
                ' adicionales ahora delega la responabilidad en el eBOOK. Se agregar el prefijo del usuario y compañía.
                ' La compañía será determinada por el ID, el usuario no influye en su determinación. Sin embargo, puede
                ' que existan libros creados antes de que este cambio se haya realizado. En esa caso el prefijo no aplica y
                ' se debe usar el que venga como parámetro.
                Dim TableName As String = String.Empty
                If SqlHelper.TableExists(BookName, CONFIG.SystemConnectionString) Then TableName = BookName Else TableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                oConnection = New SqlClient.SqlConnection(CONFIG.SystemConnectionString)
                oConnection.Open()
                oCommand = New SqlClient.SqlCommand()
                Count = 0
                With oCommand
                    .Connection = oConnection
                    .CommandType = CommandType.Text
                    ' The row count is read and discarded, so an update that matches no row gives
                    ' no error.
                    .CommandText = String.Format("UPDATE {0} SET {1}  WHERE {2}; select @@RowCount;", TableName, sbValueImages.ToString, WhereParam)
                    For Each Imagen As KeyValuePair(Of String, Byte()) In ListImages
                        ' Image bytes are bound as VarBinary parameters, not written into the SQL
                        ' text.
                        .Parameters.Add(New SqlParameter($"@{Imagen.Key}", SqlDbType.VarBinary, Int32.MaxValue, Imagen.Key))
                        .Parameters(String.Format("@{0}", Imagen.Key)).Value = Imagen.Value
                        Count += 1
                    Next
                    .ExecuteScalar()
                End With
            End If
        Catch ex As Exception
            Dim errorMessage As String = $"CLS_FilesAttach.UpdateAttachment: {ex.Message}"
            Console.WriteLine(errorMessage)
            Throw New Exception(errorMessage)
        Finally
            ' Runs after both success and failure, so the connection opened above is always
            ' released.
            If oConnection IsNot Nothing Then oConnection.Close()
            If oCommand IsNot Nothing Then oCommand.Dispose()
            If oConnection IsNot Nothing Then oConnection.Dispose()
        End Try
    End Sub

End Class
End Namespace
