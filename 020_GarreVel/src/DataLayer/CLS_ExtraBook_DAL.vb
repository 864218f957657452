' Manages the physical tables behind books. ValideExistBook renames a table that shares a book's
' name but is not registered to Name_TMP. CopyEstructureData inserts that table's rows into the
' book's header table, moves the book's folio in DBCONF_BLOQ past the copied numbers, and renames
' Name_TMP with an OLD suffix. AddColumnImage and UpdateSingColumn add IMAGE columns and write
' binary values into them.
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Namespace DataLayer
Public Class CLS_ExtraBook_DAL

    ''' <summary>
    ''' Looks the name up in sys.objects under the dbo schema and counts only user tables (type U),
    ''' so a view with that name gives False.
    ''' </summary>
    Public Function ExistTable(TableName As String) As Boolean
        Try
            Dim sSQL As New StringBuilder
            sSQL.AppendFormat("SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[{0}]') AND type in (N'U')", TableName)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSQL.ToString, CONFIG.SystemConnectionString)
            If dt.Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            Throw New Exception(String.Format("ExistTable:{0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' A table in information_schema that CheckExistBook does not treat as a registered book is
    ''' renamed to Name_TMP; if there is no such table, nothing happens.
    ''' </summary>
    Public Sub ValideExistBook(TableName As String)
        Try
            Dim sql As String = String.Format("Select * from information_schema.tables where Table_Name = '{0}'", TableName)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)
            If dt.Rows.Count > 0 Then
                If Not CheckExistBook(TableName) Then
                    ChangeNameTable(TableName, False)
                End If
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("ValideExistBook:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' True only when the physical table exists and dbmaestra has a row whose TAB_ENC equals the
    ''' name and that joins to dbconf_bloq; when the table is missing, control leaves the If and the
    ''' function returns the default False.
    ''' </summary>
    Public Function CheckExistBook(TableName As String) As Boolean
        Try

            If SqlHelper.TableExists(TableName, CONFIG.SystemConnectionString) Then
                Dim sSQL As String = String.Format("select * from dbconf_bloq inner join dbmaestra on dbmaestra.cve_bloq = dbconf_bloq.cve_bloq where dbmaestra.TAB_ENC = '{0}' ", TableName)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(sSQL, CONFIG.SystemConnectionString)
                If dt.Rows.Count > 0 Then Return True
                Return False
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("CheckExistBook:{0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' The suffix is added with no separator: False turns Foo into Foo_TMP, and True turns Foo_TMP
    ''' into Foo_TMPOLD.
    ''' </summary>
    Public Sub ChangeNameTable(BookName As String, Optional OldTable As Boolean = False)
        Try
            Dim sql As String = String.Format("EXEC sp_rename '{0}', '{0}{1}'; ", BookName, IIf(OldTable, "OLD", "_TMP"))
            LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteNonQuery(sql.ToString(), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("ChangeNameTable:{0}", ex.Message))
        End Try
    End Sub


    ''' <summary>
    ''' Runs only when Name_TMP exists and has rows, so an empty _TMP table stays in place; every
    ''' column of the _TMP table is listed, so each one must also exist under the same name in the
    ''' header table.
    ''' </summary>
    Sub CopyEstructureData(TableName As String, FieldIdentiy As String)
        Try
            If ExistTable(String.Format("{0}_TMP", TableName)) Then
                Dim s As String = String.Format("SELECT * FROM {0}_TMP", TableName)
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(s, CONFIG.SystemConnectionString)
                If dt.Rows.Count <> 0 Then
                    Dim sColumnsSring As String = String.Empty
                    For Each dc As DataColumn In dt.Columns
                        sColumnsSring += IIf(sColumnsSring.Length > 0, ",", "") & dc.ColumnName
                    Next

                    Dim oBloq As New CLS_MAESTRA With {.ConnectionString = CONFIG.SystemConnectionString}
                    Dim TABENC As String = oBloq.GetHeaderTableName(TableName)
                    Dim CveBloq As Integer = oBloq.GetBookIdbyTableName(TableName)

                    s = String.Empty
                    s += String.Format("INSERT INTO {0}(CVE_BLOQ, FHA_ALTA, USUARIO,NUM_DOC,{1})", TABENC, sColumnsSring)
                    ' Each copied row gets the book id, the current date, the logged-in user's
                    ' login and a NUM_DOC from the FieldIdentiy expression, which goes into the
                    ' SQL unquoted and is evaluated per row, e.g. a column name.
                    s += String.Format("SELECT {0},GETDATE(),'{1}', {3},{4} FROM {2}_TMP", CveBloq, gUsuario.Login, TableName, FieldIdentiy, sColumnsSring)

                    Dim iRes As Integer = SqlHelper.ExecuteNonQuery(s.ToString, CONFIG.SystemConnectionString)
                    If iRes > 0 Then
                        ' Sets the book's next folio to one past the highest NUM_DOC now in the
                        ' header table, e.g. a highest NUM_DOC of 57 gives FOL_ACT 58, so new
                        ' documents do not reuse copied numbers.
                        s = String.Format("DECLARE @NUM_DOC INT;  SELECT TOP 1@NUM_DOC = NUM_DOC FROM {0} ORDER BY NUM_DOC DESC; UPDATE DBCONF_BLOQ SET FOL_ACT = (@NUM_DOC + 1) WHERE CVE_BLOQ = {1}", TABENC, CveBloq)

                        SqlHelper.ExecuteNonQuery(s.ToString, CONFIG.SystemConnectionString)
                        ' After the rename to Name_TMPOLD, ExistTable returns False on later
                        ' calls, so the rows are not copied twice; if the insert affected no rows,
                        ' neither this step nor the folio update runs.
                        ChangeNameTable($"{TableName}_TMP", True)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("ChangeNameTable:{0}", ex.Message))
        End Try
    End Sub

    Sub AddColumnImage(iColumnName As String, iBookName As String)
        Try
            Dim sTabEnc As String
            ' Uses the given name when a physical table with that name exists, and otherwise the
            ' header table found for the book.
            If SqlHelper.TableExists(iBookName, CONFIG.SystemConnectionString) Then sTabEnc = iBookName Else sTabEnc = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(iBookName, CONFIG.SystemConnectionString)
            Dim s As New StringBuilder
            ' The information_schema check lets the ALTER run only once, so repeated calls for the
            ' same column change nothing.
            s.AppendFormat("IF NOT EXISTS (SELECT column_name FROM information_schema.columns WHERE table_name = '{0}' AND column_name = '{1}') ", sTabEnc, iColumnName)
            s.AppendFormat(" ALTER TABLE {0} ADD {1} IMAGE", sTabEnc, iColumnName)
            SqlHelper.ExecuteNonQuery(s.ToString, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception(String.Format("AddColumnImage:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Writes byte arrays into columns of a book record: each ListImages key names a column and
    ''' gets a VarBinary(max) parameter of the same name, and the WHERE clause joins each KeyParam
    ''' pair as Key = Value with AND, placing values verbatim and unquoted; a null or empty
    ''' ListImages does nothing.
    ''' </summary>
    Sub UpdateSingColumn(ListImages As Dictionary(Of String, Byte()), BookName As String, KeyParam As Dictionary(Of String, String))
        Dim SqlConnection As SqlConnection = Nothing
        Dim SqlCommand As SqlCommand = Nothing
        Try
            If ListImages IsNot Nothing AndAlso ListImages.Count > 0 Then
                Dim strSQL As New System.Text.StringBuilder
                Dim strKeys As String = String.Empty
                Dim iParameter As Integer = 0

                For Each keyItem As KeyValuePair(Of String, String) In KeyParam
                    strKeys += IIf(strKeys.Length > 0, " AND ", "") & String.Format("{0} = {1}", keyItem.Key, keyItem.Value)
                Next

                For Each imgItem As KeyValuePair(Of String, Byte()) In ListImages
                    strSQL.AppendLine(IIf(strSQL.ToString.Length > 0, ",", "")) : strSQL.AppendFormat("{0} = @{0}", imgItem.Key, iParameter)
                    iParameter += 1
                Next

                Dim sTabHeader As String = String.Empty
                If SqlHelper.TableExists(BookName, CONFIG.SystemConnectionString) Then sTabHeader = BookName Else sTabHeader = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                SqlConnection = New SqlConnection(CONFIG.SystemConnectionString)
                SqlConnection.Open()
                SqlCommand = New SqlCommand
                iParameter = 0
                With SqlCommand
                    .Connection = SqlConnection
                    .CommandType = CommandType.Text
                    .CommandText = String.Format("UPDATE {0} SET {1}  WHERE {2}; select @@RowCount;", sTabHeader, strSQL.ToString, strKeys)
                    For Each imgItem As KeyValuePair(Of String, Byte()) In ListImages
                        .Parameters.Add(New SqlClient.SqlParameter(String.Format("@{0}", imgItem.Key), SqlDbType.VarBinary, Int32.MaxValue, imgItem.Key))
                        .Parameters.Item(String.Format("@{0}", imgItem.Key)).Value = imgItem.Value
                        iParameter += 1
                    Next
                    .ExecuteScalar()
                End With
            End If
        Catch ex As Exception
            Dim sMsgError As String = String.Format("CLS_FilesAttach.UpdateAttachment: {0}", ex.Message)
            Console.WriteLine(sMsgError)
            Throw New Exception(sMsgError)
        Finally
            ' The connection is closed and disposed whether or not the update failed; both objects
            ' stay Nothing when ListImages was empty.
            If SqlConnection IsNot Nothing Then SqlConnection.Close()
            If SqlCommand IsNot Nothing Then SqlCommand.Dispose()
            If SqlConnection IsNot Nothing Then SqlConnection.Dispose()
        End Try

    End Sub

End Class
End Namespace
