' Reads, inserts and updates one "Conf. de Cal. ISPT" record through a book-based data layer,
' mapping between the CLS_ConfCalISPTInfo entity and the header table's coded columns
' (cve81–cve88, num52–num53, txt70–txt72, txt173–txt178). GetEntityObject queries the header table
' directly with SQL, while Insert and Update build a column/value/type list and hand it to the
' shared Functions helpers keyed by BookName. The class holds no state: every call reads
' CONFIG.SystemConnectionString afresh. Each method wraps any failure in a new Exception whose
' message is prefixed with a class and method label, after writing it to the console.
Imports System.Collections.Generic
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL


Namespace DataLayer
Public Class CLS_ConfCalISPTDAL
#Region "Constantes"

    ''' <summary>
    ''' BookName is the only constant this class passes on: the header table lookup, InsertinBook
    ''' and UpdateinBook all receive it, so changing it moves all three methods to another book
    ''' together.
    ''' </summary>
    Public Const BookName As String = "Conf. de Cal. ISPT"
    Public Const SubSetName As String = "SubSet-Conf. de Cal. ISPT"
    Public Const HeaderTableName As String = "dbENC48"
    Public Const DetailTableName As String = "dbDET48"
#End Region

#Region "Interfase Publica"

    ''' <summary>
    ''' Resolves the header table name for the book, selects the rows whose num_doc equals Id and
    ''' copies the first row into a new entity. When the query returns Nothing or no rows, a default
    ''' CLS_ConfCalISPTInfo is still returned rather than Nothing, so callers cannot tell "not
    ''' found" from an empty record by a null check.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ConfCalISPTInfo
        Try
            Dim LstrHeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            ' Id is an Integer formatted straight into the SQL text, e.g. Id 7 with table T gives
            ' "Select * from T where num_doc = 7".
            Dim LobjDTConfCalISPT As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", LstrHeaderTableName, Id), CONFIG.SystemConnectionString)
            Dim LobjConfCalISPT As New CLS_ConfCalISPTInfo

            ' Both checks guard Rows(0), which would throw on an empty table.
            If Not LobjDTConfCalISPT Is Nothing Then
                If LobjDTConfCalISPT.Rows.Count > 0 Then

                    ' Only row 0 is read even if several rows share num_doc. For each column, a
                    ' DBNull value becomes an empty string before it is assigned to the entity
                    ' property, so null columns reach the entity as "" rather than as DBNull.
                    LobjConfCalISPT.Id = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("Num_Doc")), "", LobjDTConfCalISPT.Rows(0).Item("Num_Doc"))
                    LobjConfCalISPT.CalculoAnual = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve81")), "", LobjDTConfCalISPT.Rows(0).Item("cve81"))
                    LobjConfCalISPT.TipoDeCalculo = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve82")), "", LobjDTConfCalISPT.Rows(0).Item("cve82"))
                    ' num52 and num53 are the columns that Insert and Update write as decimales;
                    ' here they go through the same DBNull-to-empty-string mapping as the text and
                    ' key columns.
                    LobjConfCalISPT.DiasPProporcion = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("num52")), "", LobjDTConfCalISPT.Rows(0).Item("num52"))
                    LobjConfCalISPT.DiasMinAjAnual = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("num53")), "", LobjDTConfCalISPT.Rows(0).Item("num53"))
                    LobjConfCalISPT.ConfCalc113141 = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt70")), "", LobjDTConfCalISPT.Rows(0).Item("txt70"))
                    LobjConfCalISPT.ConfCalculo86 = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt71")), "", LobjDTConfCalISPT.Rows(0).Item("txt71"))
                    LobjConfCalISPT.ConfCalculo79 = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt72")), "", LobjDTConfCalISPT.Rows(0).Item("txt72"))
                    LobjConfCalISPT.SumarDiasAcum = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve83")), "", LobjDTConfCalISPT.Rows(0).Item("cve83"))
                    LobjConfCalISPT.AusentismoSGoce = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve84")), "", LobjDTConfCalISPT.Rows(0).Item("cve84"))
                    LobjConfCalISPT.ConcPerGrab86 = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve85")), "", LobjDTConfCalISPT.Rows(0).Item("cve85"))
                    LobjConfCalISPT.ConcAcumImp86 = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve86")), "", LobjDTConfCalISPT.Rows(0).Item("cve86"))
                    LobjConfCalISPT.ConcPerGrab79 = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve87")), "", LobjDTConfCalISPT.Rows(0).Item("cve87"))
                    LobjConfCalISPT.ConcAcumImp79 = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("cve88")), "", LobjDTConfCalISPT.Rows(0).Item("cve88"))
                    LobjConfCalISPT.ISPT1erSemestre = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt173")), "", LobjDTConfCalISPT.Rows(0).Item("txt173"))
                    LobjConfCalISPT.ISPT2doSemestre = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt174")), "", LobjDTConfCalISPT.Rows(0).Item("txt174"))
                    LobjConfCalISPT.Cas1erSemestre = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt175")), "", LobjDTConfCalISPT.Rows(0).Item("txt175"))
                    LobjConfCalISPT.Cas2doSemestre = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt176")), "", LobjDTConfCalISPT.Rows(0).Item("txt176"))
                    LobjConfCalISPT.ISPTAnual = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt177")), "", LobjDTConfCalISPT.Rows(0).Item("txt177"))
                    LobjConfCalISPT.CasAnual = IIf(IsDBNull(LobjDTConfCalISPT.Rows(0).Item("txt178")), "", LobjDTConfCalISPT.Rows(0).Item("txt178"))

                End If
            End If

            ' Reached both when a row was mapped and when nothing was found.
            Return LobjConfCalISPT
        Catch ex As Exception
            ' Only the message text goes into the new exception, prefixed so the caller can see
            ' which data-layer method failed.
            Dim LstrMessage As String = String.Format("CLS_ConfCalISPTDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(LstrMessage)
            Throw New Exception(LstrMessage)
        End Try
    End Function
    ''' <summary>
    ''' Packs the entity into 19 column/value/type entries and returns whatever InsertinBook returns
    ''' for the book. Id is not part of the list, so the new record's number comes from
    ''' InsertinBook, not from the entity. The Nothing passed as third argument is the same one
    ''' Update passes.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_ConfCalISPTInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim LobjFieldValueList As New List(Of CLS_FieldValues)

                With EntityObject
                    ' Column prefixes match the field types used: cve columns go as key, num
                    ' columns as decimales and txt columns as texto. The column-to-property pairs
                    ' must stay the same as in GetEntityObject, or a saved value will be read back
                    ' into a different property.
                    LobjFieldValueList.Add(New CLS_FieldValues("cve81", .CalculoAnual, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve82", .TipoDeCalculo, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("num52", .DiasPProporcion, ModEnums.FieldType.decimales))
                    LobjFieldValueList.Add(New CLS_FieldValues("num53", .DiasMinAjAnual, ModEnums.FieldType.decimales))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt70", .ConfCalc113141, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt71", .ConfCalculo86, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt72", .ConfCalculo79, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve83", .SumarDiasAcum, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve84", .AusentismoSGoce, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve85", .ConcPerGrab86, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve86", .ConcAcumImp86, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve87", .ConcPerGrab79, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve88", .ConcAcumImp79, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt173", .ISPT1erSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt174", .ISPT2doSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt175", .Cas1erSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt176", .Cas2doSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt177", .ISPTAnual, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt178", .CasAnual, ModEnums.FieldType.texto))

                End With

                ' BookName, not HeaderTableName, identifies the target; InsertinBook receives the
                ' book name and the connection string.
                Return Functions.InsertinBook(BookName, LobjFieldValueList, Nothing, CONFIG.SystemConnectionString)
            Else
                ' Raised inside the Try, so the caller actually receives it rewrapped as
                ' "CLS_ConfCalISPTDAL.Insert: No recibí un parámetro valido para insertar a
                ' ConfCalISPT."
                Throw New Exception("No recibí un parámetro valido para insertar a ConfCalISPT.")
            End If
        Catch ex As Exception
            Dim LstrMessage As String = String.Format("CLS_ConfCalISPTDAL.Insert: {0}", ex.Message)
            Console.WriteLine(LstrMessage)
            Throw New Exception(LstrMessage)
        End Try
    End Function
    ''' <summary>
    ''' Builds the same field list as Insert and passes it to UpdateinBook for the record Id. A
    ''' Nothing argument raises an exception.
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_ConfCalISPTInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim LobjFieldValueList As New List(Of CLS_FieldValues)

                ' Must list the same 19 column/property/type entries as Insert; if one is added or
                ' retyped in only one of them, inserts and updates will write different sets of
                ' columns.
                With EntityObject
                    LobjFieldValueList.Add(New CLS_FieldValues("cve81", .CalculoAnual, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve82", .TipoDeCalculo, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("num52", .DiasPProporcion, ModEnums.FieldType.decimales))
                    LobjFieldValueList.Add(New CLS_FieldValues("num53", .DiasMinAjAnual, ModEnums.FieldType.decimales))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt70", .ConfCalc113141, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt71", .ConfCalculo86, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt72", .ConfCalculo79, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve83", .SumarDiasAcum, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve84", .AusentismoSGoce, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve85", .ConcPerGrab86, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve86", .ConcAcumImp86, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve87", .ConcPerGrab79, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("cve88", .ConcAcumImp79, ModEnums.FieldType.key))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt173", .ISPT1erSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt174", .ISPT2doSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt175", .Cas1erSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt176", .Cas2doSemestre, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt177", .ISPTAnual, ModEnums.FieldType.texto))
                    LobjFieldValueList.Add(New CLS_FieldValues("txt178", .CasAnual, ModEnums.FieldType.texto))
                End With

                ' The record to change is given only by EntityObject.Id, passed apart from the
                ' field list; a default entity from GetEntityObject's not-found path has no row
                ' with that Id to update.
                Return Functions.UpdateinBook(BookName, LobjFieldValueList, Nothing, EntityObject.Id, CONFIG.SystemConnectionString)
            Else
                ' Caught by the handler below and rewrapped with its prefix like any other
                ' failure.
                Throw New Exception("No recibí un parámetro valido para actualizar ConfCalISPT.")
            End If
        Catch ex As Exception
            ' Same wrapping as the other two methods: console output, then a new Exception that
            ' carries only the prefixed message.
            Dim LstrMessage As String = String.Format("CLS_ConfCalISPTDAL.Insert: {0}", ex.Message)
            Console.WriteLine(LstrMessage)
            Throw New Exception(LstrMessage)
        End Try
    End Function
#End Region

#Region "Interfase Privada"

#End Region
End Class
End Namespace
