' Reads and writes month records of the book named by BookName, and fetches a month catalogue.
' GetEntityObject resolves the header table through Functions.GetHeaderTableName, selects the row
' with the given num_doc and copies nine columns, including the Id, into a CLS_MesesInfo. Insert
' passes the other eight columns to Functions.InsertinBook to create a record. Update sends the
' same eight columns to Functions.UpdateinBook together with the object's Id, so an object loaded
' here can be changed and written back to its own record. GetCatalogoMes returns a stored
' procedure's result as a DataTable. Failures are written to the console and rethrown as a plain
' Exception with a prefixed message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.common.dataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    Public Class CLS_MesesDAL

        ''' <summary>
        ''' Book key used to locate the header table when reading and to insert or update records
        ''' through Functions.
        ''' </summary>
        Public Const BookName As String = "Meses"
        Public Const SubSetName As String = "SubSet-Meses"

        Public Const HeaderTableName As String = "dbENC47"

        Public Const DetailTableName As String = "dbDET47"


        ''' <summary>
        ''' Returns a default CLS_MesesInfo, not Nothing, when the query finds no row, and reads
        ''' only the first row when it finds several.
        ''' </summary>
        Public Function GetEntityObject(ByVal Num_Doc As Integer) As CLS_MesesInfo
            Try
                Dim StrSQL As String
                Dim MesesTable As DataTable
                Dim MesesObject As New CLS_MesesInfo
                Dim MesesHeaderTableName As String

                MesesHeaderTableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)

                ' Num_Doc is an Integer and is formatted as digits; for example, 3 yields "where
                ' num_doc = 3".
                StrSQL = String.Format("Select * from {0} where num_doc = {1}",
                                       MesesHeaderTableName, Num_Doc)

                MesesTable = SqlHelper.ExecuteDatatable(StrSQL,
                                                        CONFIG.SystemConnectionString)

                If Not MesesTable Is Nothing Then
                    If MesesTable.Rows.Count > 0 Then

                        ' Id comes from the Num_Doc column, and Update later passes it to
                        ' UpdateinBook to pick the record. An object whose row wasn't found keeps
                        ' the default Id of a new CLS_MesesInfo.
                        MesesObject.Id = IIf(IsDBNull(MesesTable.Rows(0)("Num_Doc")), "", MesesTable.Rows(0)("Num_Doc"))

                        MesesObject.Mes = IIf(IsDBNull(MesesTable.Rows(0)("txt66")), "", MesesTable.Rows(0)("txt66"))
                        ' Each NULL column is replaced by an empty string, which is then assigned
                        ' to the property whatever its declared type. IIf evaluates both branches,
                        ' so the column value is always read first.
                        MesesObject.NumerodeMes = IIf(IsDBNull(MesesTable.Rows(0)("NumeroMes")), "", MesesTable.Rows(0)("NumeroMes"))
                        MesesObject.NombredeMes = IIf(IsDBNull(MesesTable.Rows(0)("NombreMes")), "", MesesTable.Rows(0)("NombreMes"))
                        MesesObject.DIAS_MES = IIf(IsDBNull(MesesTable.Rows(0)("DIAS_MES")), "", MesesTable.Rows(0)("DIAS_MES"))
                        MesesObject.NUM_MES = IIf(IsDBNull(MesesTable.Rows(0)("NUM_MES")), "", MesesTable.Rows(0)("NUM_MES"))
                        MesesObject.NUMEROBIM = IIf(IsDBNull(MesesTable.Rows(0)("NUMEROBIM")), "", MesesTable.Rows(0)("NUMEROBIM"))
                        MesesObject.BIM_MES1 = IIf(IsDBNull(MesesTable.Rows(0)("BIM_MES1")), "", MesesTable.Rows(0)("BIM_MES1"))
                        MesesObject.BIM_MES2 = IIf(IsDBNull(MesesTable.Rows(0)("BIM_MES2")), "", MesesTable.Rows(0)("BIM_MES2"))

                    End If
                End If

                Return MesesObject

            Catch ex As Exception
                Dim strError As String = String.Format("CLS_MesesDAL.GetEntityObject: {0}",
                                                       ex.Message)
                Console.WriteLine(strError)
                ' Only the prefixed message survives into the new Exception; the original
                ' exception's type and stack trace are dropped.
                Throw New Exception(strError)
            End Try

        End Function
        ''' <summary>
        ''' Throws before building anything if EntityObject is Nothing. Otherwise it writes eight
        ''' columns, leaving Id out, and returns the integer from Functions.InsertinBook unchanged.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_MesesInfo) As Integer
            Try
                Dim FieldValueList As List(Of CLS_FieldValues)
                Dim Num_Doc As Integer
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí el parámetro de Meses.")
                End If

                FieldValueList = New List(Of CLS_FieldValues)

                With EntityObject

                    ' The FieldType tag on each entry tells Functions how to handle the value:
                    ' NumeroMes, DIAS_MES and NUMEROBIM are sent as Number_, and the rest as
                    ' String_. Column names must match the ones read in GetEntityObject.
                    FieldValueList.Add(New CLS_FieldValues("txt66", .Mes, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("NumeroMes", .NumerodeMes, ModEnums.FieldType.Number_))
                    FieldValueList.Add(New CLS_FieldValues("NombreMes", .NombredeMes, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("DIAS_MES", .DIAS_MES, ModEnums.FieldType.Number_))
                    FieldValueList.Add(New CLS_FieldValues("NUM_MES", .NUM_MES, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("NUMEROBIM", .NUMEROBIM, ModEnums.FieldType.Number_))
                    FieldValueList.Add(New CLS_FieldValues("BIM_MES1", .BIM_MES1, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("BIM_MES2", .BIM_MES2, ModEnums.FieldType.String_))

                End With

                Num_Doc = Functions.InsertinBook(BookName, FieldValueList, Nothing, CONFIG.SystemConnectionString)

                Return Num_Doc
            Catch ex As Exception
                Dim strError As String = String.Format("CLS_MesesDAL.Insert: {0}",
                                                       ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

        ''' <summary>
        ''' Sends the same eight columns as Insert and identifies the target record by
        ''' EntityObject.Id. Id therefore has to hold an existing record's num_doc, which it does
        ''' after a successful GetEntityObject.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_MesesInfo) As Integer
            Try
                Dim FieldValueList As List(Of CLS_FieldValues)
                Dim Num_Doc As Integer
                If EntityObject Is Nothing Then
                    Throw New Exception("No recibí el parámetro de Meses.")
                End If

                FieldValueList = New List(Of CLS_FieldValues)

                With EntityObject

                    ' This list repeats the one in Insert, so a column added to or renamed in one
                    ' method needs the same change in the other.
                    FieldValueList.Add(New CLS_FieldValues("txt66", .Mes, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("NumeroMes", .NumerodeMes, ModEnums.FieldType.Number_))
                    FieldValueList.Add(New CLS_FieldValues("NombreMes", .NombredeMes, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("DIAS_MES", .DIAS_MES, ModEnums.FieldType.Number_))
                    FieldValueList.Add(New CLS_FieldValues("NUM_MES", .NUM_MES, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("NUMEROBIM", .NUMEROBIM, ModEnums.FieldType.Number_))
                    FieldValueList.Add(New CLS_FieldValues("BIM_MES1", .BIM_MES1, ModEnums.FieldType.String_))
                    FieldValueList.Add(New CLS_FieldValues("BIM_MES2", .BIM_MES2, ModEnums.FieldType.String_))

                End With

                ' Nothing goes in the third argument, as in Insert, and the Id is passed just
                ' before the connection string.
                Num_Doc = Functions.UpdateinBook(BookName, FieldValueList, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)

                Return Num_Doc
            Catch ex As Exception
                Dim strError As String = String.Format("CLS_MesesDAL.Insert: {0}",
                                                       ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try
        End Function

        ''' <summary>
        ''' Runs the stored procedure as a text command with no parameters and returns the DataTable
        ''' from SqlHelper unchanged. String.Format has no placeholders to fill here, so it leaves
        ''' the command text as written.
        ''' </summary>
        Public Function GetCatalogoMes() As DataTable
            Try
                ' The value 3000 goes to ExecuteDatatable as an extra third argument, which
                ' GetEntityObject's call does not pass.
                Return SqlHelper.ExecuteDatatable(String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoMeses_"),
                                                  CONFIG.SystemConnectionString, 3000)
            Catch ex As Exception
                Dim strError As String = String.Format("CLS_MesesDAL.GetCatalogoMes: {0}",
                                                       ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try
        End Function

    End Class
End Namespace
