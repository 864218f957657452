' Stores the import settings in the NorberiaConfig book and reads them back. The constructor must
' run first: it builds a CLS_MAESTRA on the system connection string and resolves the book's
' header table name. GetConfig then uses that name to qualify every column in its query. Save maps
' the settings object to column values and uses its Id to decide between an update and an insert.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer
''' <summary>
''' Holds the import settings as records of the "NorberiaConfig" book. Save writes a record, and
''' GetConfig reads one back as a DataTable.
''' </summary>
Public Class CLS_NorberiaConfig_DAL


    Public Const BookName As String = "NorberiaConfig"
   
    ''' <summary>
    ''' This is resolved once in the constructor and reused by every GetConfig call, so the lookup
    ''' is not repeated per query.
    ''' </summary>
    Private HeaderTableName As String = String.Empty
    Private gMaestra As CLS_MAESTRA


    Sub New()

        gMaestra = New CLS_MAESTRA
        gMaestra.ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        HeaderTableName = gMaestra.GetHeaderTableName(BookName)


    End Sub

    Public Function Save(NorberiaConfigInfo As CLS_NorberiaConfig_INFO) As Integer
        Try
            Dim lValues As New List(Of CLS_FieldValues)

            With NorberiaConfigInfo
                ' Several property names differ from their columns: Origin goes to OriginData,
                ' IdProyectoEspirit to IdProjectEspirit and ClavesAT to ClaveSAT. GetConfig reads
                ' these same column names back.
                lValues.Add(New CLS_FieldValues("OriginData", .Origin, FieldType.String))
                lValues.Add(New CLS_FieldValues("TypeImport", .TypeImport, FieldType.String))
                lValues.Add(New CLS_FieldValues("IdProject", .IdProject, FieldType.Integer))
                lValues.Add(New CLS_FieldValues("InputPath", .InputPath, FieldType.String))
                lValues.Add(New CLS_FieldValues("MoveFile", .MoveFile, FieldType.Boolean))
                lValues.Add(New CLS_FieldValues("OutputPath", .OutputPath, FieldType.String))
                lValues.Add(New CLS_FieldValues("ComprobantePath", .ComprobantePath, FieldType.String))
                lValues.Add(New CLS_FieldValues("ProcessAutomatic", .ProcessAutomatic, FieldType.Boolean))
                lValues.Add(New CLS_FieldValues("TypeSummary", .TypeSummary, FieldType.String))
                lValues.Add(New CLS_FieldValues("ProcessYear", .ProcessYear, FieldType.Integer))
                lValues.Add(New CLS_FieldValues("processMonth", .processMonth, FieldType.Integer))
                lValues.Add(New CLS_FieldValues("IdProjectEspirit", .IdProyectoEspirit, FieldType.Integer))
                lValues.Add(New CLS_FieldValues("RestarMontosPerc", .RestarMontosPerc, FieldType.Boolean))
                lValues.Add(New CLS_FieldValues("ClaveSAT", .ClavesAT, FieldType.Boolean))
                ' A positive Id updates that record and returns the Id itself, ignoring
                ' UpdateinBook's return value. An Id of 0 or less inserts and returns
                ' InsertinBook's result. For example, Id 7 updates record 7 and returns 7, and
                ' only this branch adds NUM_DOC to the values.
                If (.Id > 0) Then
                    lValues.Add(New CLS_FieldValues("NUM_DOC", .Id, FieldType.Integer))
                    Functions.UpdateinBook(BookName, lValues,, .Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    Return .Id
                Else
                    Return Functions.InsertinBook(BookName, lValues, , LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End If


            End With

        Catch ex As Exception
            ' Failures, including a Nothing argument reaching the With block, are rethrown with a
            ' "Save:" prefix and only the original message text.
            Throw New Exception($"Save:{ex.Message}")
        End Try
    End Function

    Function GetConfig() As DataTable
        Try

            Dim query As New System.Text.StringBuilder
            ' Each column entry ends in a comma except ClaveSAT, which ends in a space so that
            ' "from" follows it. A column added after it must also add the missing comma.
            query.AppendFormat("SELECT top 1  ")
            query.AppendFormat("{0}.{1},", HeaderTableName, "NUM_DOC")
            query.AppendFormat("{0}.{1},", HeaderTableName, "OriginData")
            query.AppendFormat("{0}.{1},", HeaderTableName, "TypeImport")
            query.AppendFormat("{0}.{1},", HeaderTableName, "IdProject")
            query.AppendFormat("{0}.{1},", HeaderTableName, "MoveFile")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "OutputPath")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "InputPath")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "ComprobantePath")
            query.AppendFormat("{0}.{1},", HeaderTableName, "ProcessAutomatic")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "TypeSummary")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "processMonth")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "ProcessYear")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "IdProjectEspirit")
            query.AppendFormat("{0}.{1}, ", HeaderTableName, "RestarMontosPerc")
            query.AppendFormat("{0}.{1} ", HeaderTableName, "ClaveSAT")

            ' Only records with NUM_DOC above zero qualify, and top 1 limits the result to at most
            ' one row. No ORDER BY is given, so the query does not fix which qualifying record is
            ' chosen.
            query.AppendFormat("from {0} WHERE NUM_DOC > 0 ", HeaderTableName)
            Return SqlHelper.ExecuteDatatable(query.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
        Catch ex As Exception
            Throw New Exception($"GetConfig:{ex.Message}")
        End Try
    End Function


End Class
End Namespace
