' Reads and saves one import-configuration record in the NorberiaConfig book. The constructor
' resolves the physical header table name through CLS_MAESTRA, and GetConfig needs that name to
' build its SELECT. Save chooses between update and insert from the record's Id. Both methods
' rethrow failures with a short method-name prefix and write nothing to the console.
Imports System.Data.SqlClient
Imports System.Text
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.EVRERA
Imports LORVAVEX.EVRERA.GLOBAL

Namespace DataLayer
    ''' <summary>
    ''' Reads and saves the import configuration kept in the NorberiaConfig book.
    ''' </summary>
    Public Class CLS_NorberiaConfig_DAL
#Region "Declaraciones"
        Public Const BookName As String = "NorberiaConfig"
        ''' <summary>
        ''' Filled once in the constructor. GetConfig uses it both as the FROM table and as the
        ''' qualifier for every column.
        ''' </summary>
        Private HeaderTableName As String = String.Empty
        ''' <summary>
        ''' Field initializers run before the constructor body, so gMaestra already has its
        ''' connection string when the constructor calls GetHeaderTableName.
        ''' </summary>
        Private gMaestra As CLS_MAESTRA = New CLS_MAESTRA() With {
          .ConnectionString = CONFIG.SystemConnectionString
        }
#End Region

        Public Sub New()
            HeaderTableName = gMaestra.GetHeaderTableName(BookName)
        End Sub

        Public Function Save(NorberiaConfigInfo As CLS_NorberiaConfig_INFO) As Integer
            Try
                Dim lstFV As New List(Of CLS_FieldValues)
                With NorberiaConfigInfo
                    ' Text settings use ftText, flags use ftBoolean, and numbers such as the
                    ' project ids, year and month use ftCurrency.
                    lstFV.Add(New CLS_FieldValues("OriginData", .Origin, ModEnums.FieldType.ftText))
                    lstFV.Add(New CLS_FieldValues("TypeImport", .TypeImport, ModEnums.FieldType.ftText))
                    lstFV.Add(New CLS_FieldValues("IdProject", .IdProject, ModEnums.FieldType.ftCurrency))
                    lstFV.Add(New CLS_FieldValues("InputPath", .InputPath, ModEnums.FieldType.ftText))
                    lstFV.Add(New CLS_FieldValues("MoveFile", .MoveFile, ModEnums.FieldType.ftBoolean))
                    lstFV.Add(New CLS_FieldValues("OutputPath", .OutputPath, ModEnums.FieldType.ftText))
                    lstFV.Add(New CLS_FieldValues("ComprobantePath", .ComprobantePath, ModEnums.FieldType.ftText))
                    lstFV.Add(New CLS_FieldValues("ProcessAutomatic", .ProcessAutomatic, ModEnums.FieldType.ftBoolean))
                    lstFV.Add(New CLS_FieldValues("TypeSummary", .TypeSummary, ModEnums.FieldType.ftText))
                    lstFV.Add(New CLS_FieldValues("ProcessYear", .ProcessYear, ModEnums.FieldType.ftCurrency))
                    lstFV.Add(New CLS_FieldValues("processMonth", .processMonth, ModEnums.FieldType.ftCurrency))
                    ' Property and column names differ here and in the ClaveSAT entry:
                    ' IdProyectoEspirit is stored as IdProjectEspirit and ClavesAT as ClaveSAT.
                    lstFV.Add(New CLS_FieldValues("IdProjectEspirit", .IdProyectoEspirit, ModEnums.FieldType.ftCurrency))
                    lstFV.Add(New CLS_FieldValues("RestarMontosPerc", .RestarMontosPerc, ModEnums.FieldType.ftBoolean))
                    lstFV.Add(New CLS_FieldValues("ClaveSAT", .ClavesAT, ModEnums.FieldType.ftBoolean))
                    ' A positive Id means the record already exists. Id 3 adds NUM_DOC = 3 to the
                    ' list, updates record 3 and returns 3. An Id of 0 or below inserts a new
                    ' record and returns the number from InsertinBook.
                    If (.Id > 0) Then
                        lstFV.Add(New Global.LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("NUM_DOC", .Id, Global.LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCurrency))
                        Functions.UpdateinBook(BookName, lstFV, Nothing, .Id, CONFIG.SystemConnectionString)
                        Return .Id
                    Else
                        Return Functions.InsertinBook(BookName, lstFV, Nothing, CONFIG.SystemConnectionString)
                    End If
                End With
            Catch ex As Exception
                Throw New Exception(String.Format("Save:{0}", ex.Message))
            End Try
        End Function


        ''' <summary>
        ''' Returns a table with at most one row, or no rows when no record has NUM_DOC above 0. The
        ''' query has no ORDER BY, so when several records qualify the database picks which one
        ''' comes back. The column order differs from Save, so callers should read columns by name.
        ''' </summary>
        Public Function GetConfig() As DataTable
            Try
                Dim strSQL As StringBuilder = New StringBuilder()
                strSQL.AppendFormat("SELECT top 1  ")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "NUM_DOC")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "OriginData")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "TypeImport")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "IdProject")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "MoveFile")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "OutputPath")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "InputPath")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "ComprobantePath")
                strSQL.AppendFormat("{0}.{1},", HeaderTableName, "ProcessAutomatic")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "TypeSummary")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "processMonth")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "ProcessYear")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "IdProjectEspirit")
                strSQL.AppendFormat("{0}.{1}, ", HeaderTableName, "RestarMontosPerc")
                ' The last column ends with a space instead of a comma so that the FROM clause
                ' appended next forms valid SQL. A new column must be added before this line with
                ' a trailing comma.
                strSQL.AppendFormat("{0}.{1} ", HeaderTableName, "ClaveSAT")

                strSQL.AppendFormat("from {0} WHERE NUM_DOC > 0 ", HeaderTableName)
                Return DataAccess.SqlHelper.ExecuteDatatable(strSQL.ToString(), CONFIG.SystemConnectionString)
            Catch ex As Exception
                Throw New Exception(String.Format("GetConfig:{0}", ex.Message))
            End Try

        End Function

    End Class
End Namespace
