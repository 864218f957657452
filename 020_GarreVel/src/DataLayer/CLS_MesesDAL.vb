' Reads, inserts and updates one month record in a generic book store, and returns the month
' catalogue. GetEntityObject looks up the header table from BookName, selects the row for a
' document number and copies nine columns onto the entity. Insert and Update send the same eight
' data columns, with Update also passing Id as the record key. GetCatalogoMes does not use the
' book functions and runs a stored procedure directly. Every method uses the system connection
' string and rethrows failures as a new Exception with a prefixed message.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK

Namespace DataLayer
    Public Class CLS_MesesDAL
        ''' <summary>
        ''' SubSetName evaluates to "SubSet-Meses".
        ''' </summary>
        Public Const BookName As String = "Meses"
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const HeaderTableName As String = "dbENC47"
        Public Const DetailTableName As String = "dbDET47"

        ''' <summary>
        ''' A document number with no matching row yields a new, default-valued entity, not Nothing.
        ''' </summary>
        Public Function GetEntityObject(ByVal Num_Doc As Integer) As GarreVel.EntityObjects.CLS_MesesInfo
            Try
                Dim sTable As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                ' Num_Doc is formatted into the SQL text as a plain integer, for example "where
                ' num_doc = 7".
                Dim sSQL As String = String.Format("Select * from {0} where num_doc = {1}", sTable, Num_Doc)
                Dim dtResult As DataTable = SqlHelper.ExecuteDatatable(sSQL, [GLOBAL].CONFIG.SystemConnectionString)
                Dim anObject As New GarreVel.EntityObjects.CLS_MesesInfo
                If (Not (dtResult Is Nothing)) AndAlso (dtResult.Rows.Count > 0) Then
                    With anObject
                        ' Only the first row is read. DataTable column lookup by name falls back
                        ' to a case-insensitive match, so "Num_Doc" here resolves the same column
                        ' as "num_doc". Any DBNull, including in the numeric columns such as
                        ' NumeroMes and DIAS_MES, is replaced with an empty string before
                        ' assignment.
                        .Id = IIf(IsDBNull(dtResult.Rows(0).Item("Num_Doc")), "", dtResult.Rows(0).Item("Num_Doc"))
                        .Mes = IIf(IsDBNull(dtResult.Rows(0).Item("txt66")), "", dtResult.Rows(0).Item("txt66"))
                        .NumerodeMes = IIf(IsDBNull(dtResult.Rows(0).Item("NumeroMes")), "", dtResult.Rows(0).Item("NumeroMes"))
                        .NombredeMes = IIf(IsDBNull(dtResult.Rows(0).Item("NombreMes")), "", dtResult.Rows(0).Item("NombreMes"))
                        .DIAS_MES = IIf(IsDBNull(dtResult.Rows(0).Item("DIAS_MES")), "", dtResult.Rows(0).Item("DIAS_MES"))
                        .NUM_MES = IIf(IsDBNull(dtResult.Rows(0).Item("NUM_MES")), "", dtResult.Rows(0).Item("NUM_MES"))
                        .NUMEROBIM = IIf(IsDBNull(dtResult.Rows(0).Item("NUMEROBIM")), "", dtResult.Rows(0).Item("NUMEROBIM"))
                        .BIM_MES1 = IIf(IsDBNull(dtResult.Rows(0).Item("BIM_MES1")), "", dtResult.Rows(0).Item("BIM_MES1"))
                        .BIM_MES2 = IIf(IsDBNull(dtResult.Rows(0).Item("BIM_MES2")), "", dtResult.Rows(0).Item("BIM_MES2"))

                    End With
                End If
                Return anObject
            Catch ex As Exception
                ' Failures such as a column absent from the table are written to the console and
                ' rethrown as a new Exception that carries only the prefixed message.
                Dim sMessage As String
                sMessage = String.Format("CLS_MesesDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
        ''' <summary>
        ''' Returns InsertinBook's Integer result. Id is not written; only the eight data columns
        ''' are sent.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As GarreVel.EntityObjects.CLS_MesesInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    With EntityObject
                        Dim fields As New List(Of CLS_FieldValues)()
                        With EntityObject
                            fields.Add(New CLS_FieldValues("txt66", .Mes, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            ' NumerodeMes, DIAS_MES and NUMEROBIM are converted with CStr and
                            ' tagged FT_INTEGER, so a value of 12 is sent as the text "12".
                            ' NUM_MES, BIM_MES1 and BIM_MES2 are passed unconverted and tagged
                            ' FT_STRING.
                            fields.Add(New CLS_FieldValues("NumeroMes", CStr(.NumerodeMes), eBOOK.DataLayer.ModEnums.FieldType.FT_INTEGER))
                            fields.Add(New CLS_FieldValues("NombreMes", .NombredeMes, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("DIAS_MES", CStr(.DIAS_MES), eBOOK.DataLayer.ModEnums.FieldType.FT_INTEGER))
                            fields.Add(New CLS_FieldValues("NUM_MES", .NUM_MES, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("NUMEROBIM", CStr(.NUMEROBIM), eBOOK.DataLayer.ModEnums.FieldType.FT_INTEGER))
                            fields.Add(New CLS_FieldValues("BIM_MES1", .BIM_MES1, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("BIM_MES2", .BIM_MES2, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                        End With
                        Return Functions.InsertinBook(BookName, fields, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    ' Thrown inside the Try, so the caller sees "CLS_MesesDAL.Insert: No recibí el
                    ' parámetro de Meses."
                    Throw New Exception("No recibí el parámetro de Meses.")
                End If
            Catch ex As Exception
                Dim sMessage As String
                sMessage = String.Format("CLS_MesesDAL.Insert: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
        ''' <summary>
        ''' Lists the same columns, conversions and types as Insert, so an updated record can be
        ''' read back by GetEntityObject under the same column names. Id selects the record to
        ''' change.
        ''' </summary>
        Public Function Update(ByVal EntityObject As GarreVel.EntityObjects.CLS_MesesInfo) As Integer
            Try
                If Not (EntityObject Is Nothing) Then
                    With EntityObject
                        Dim fields As New List(Of CLS_FieldValues)()
                        With EntityObject
                            fields.Add(New CLS_FieldValues("txt66", .Mes, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("NumeroMes", CStr(.NumerodeMes), eBOOK.DataLayer.ModEnums.FieldType.FT_INTEGER))
                            fields.Add(New CLS_FieldValues("NombreMes", .NombredeMes, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("DIAS_MES", CStr(.DIAS_MES), eBOOK.DataLayer.ModEnums.FieldType.FT_INTEGER))
                            fields.Add(New CLS_FieldValues("NUM_MES", .NUM_MES, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("NUMEROBIM", CStr(.NUMEROBIM), eBOOK.DataLayer.ModEnums.FieldType.FT_INTEGER))
                            fields.Add(New CLS_FieldValues("BIM_MES1", .BIM_MES1, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                            fields.Add(New CLS_FieldValues("BIM_MES2", .BIM_MES2, eBOOK.DataLayer.ModEnums.FieldType.FT_STRING))
                        End With
                        Return Functions.UpdateinBook(BookName, fields, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de Meses.")
                End If
            Catch ex As Exception
                Dim sMessage As String
                sMessage = String.Format("CLS_MesesDAL.Insert: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
        ''' <summary>
        ''' Returns the DataTable produced by sp_CLS_CATALOGOS_GetCatalogoMeses_ without going
        ''' through BookName or the book functions. The value 3000 is passed to SqlHelper as a third
        ''' argument after the connection string.
        ''' </summary>
        Public Function GetCatalogoMes() As DataTable
            Try
                ' The format string has no placeholders, so the EXEC text is used exactly as
                ' written.
                Dim sSQL As String = String.Format("EXEC sp_CLS_CATALOGOS_GetCatalogoMeses_")
                Return SqlHelper.ExecuteDatatable(sSQL, [GLOBAL].CONFIG.SystemConnectionString, 3000)
            Catch ex As Exception
                ' Failures are logged and rethrown with the "CLS_MesesDAL.GetCatalogoMes: "
                ' prefix.
                Dim sMessage As String
                sMessage = String.Format("CLS_MesesDAL.GetCatalogoMes: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
    End Class
End Namespace
