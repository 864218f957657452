' Reads and writes one language-per-worker document, made of a header row and any number of detail
' rows, through a shared book helper. GetEntityObject resolves the book's header and detail table
' names at runtime, reads the header row for the given document number, then the detail rows for
' that number, and builds one info object with a Detalle list. Insert and Update flatten that same
' object into a header field list and a list of per-row field lists, and hand both to the book
' helper. Update also passes the entity's Id. On failure each method writes a message prefixed
' with the class and method name to the console, then throws it as a new Exception.
Imports LORVAVEX
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_IdiomasTrabajadorDAL
    ''' <summary>
    ''' BookName is the key that every Functions call in this class receives: it selects the tables
    ''' that GetEntityObject reads and the book that Insert and Update write to.
    ''' </summary>
    Public Const BookName As String = "Idiomas Trabajador"
    Public Const SubSetName As String = "SubSet-Idiomas Trabajador"
    Public Const HeaderTableName As String = "dbENC153"
    Public Const DetailTableName As String = "dbDET153"
    ''' <summary>
    ''' A new info object is returned even when no header row matches; Id and Descripcion then keep
    ''' their initial values. The header and detail reads are separate queries, so detail rows can
    ''' be returned without a header.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_IdiomasTrabajadorInfo
        Dim methodResult As EntityObjects.CLS_IdiomasTrabajadorInfo

        Try
            ' Both names are looked up from BookName with the system connection string, so the
            ' queries follow the tables the book is configured to use.
            Dim StrEncTable = Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString),
               StrDetTable = Functions.GetDetailTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            ' Id is formatted straight into the SQL text, and only the first row of the result is
            ' used below.
            Dim dtRECEPTORINFO As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", StrEncTable, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Dim IdiomasTrabajadorInfo As New EntityObjects.CLS_IdiomasTrabajadorInfo

            If dtRECEPTORINFO IsNot Nothing AndAlso dtRECEPTORINFO.Rows.Count > 0 Then
                With dtRECEPTORINFO
                    ' IIf evaluates both branches and returns Object, so the chosen value is
                    ' converted to the property's type on assignment.
                    IdiomasTrabajadorInfo.Id = IIf(IsDBNull(.Rows(0).Item("Num_Doc")), "", .Rows(0).Item("Num_Doc"))
                    IdiomasTrabajadorInfo.Descripcion = IIf(IsDBNull(.Rows(0).Item("cve193")), "", .Rows(0).Item("cve193"))
                End With
            Else
            End If

            ' The num_doc>0 condition makes any Id of 0 or less return no detail rows; for
            ' example, Id = 0 leaves Detalle empty even if rows with num_doc 0 exist.
            Dim dtRECEPDETINFO As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", StrDetTable, Id), PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

            Dim lstRECEPDETINFO As New List(Of EntityObjects.CLS_IdiomasTrabajadorDETInfo)
            If dtRECEPDETINFO IsNot Nothing AndAlso dtRECEPDETINFO.Rows.Count > 0 Then
                For Each dr As DataRow In dtRECEPDETINFO.Rows
                    Dim Idiomas As New EntityObjects.CLS_IdiomasTrabajadorDETInfo
                    With Idiomas
                        ' A NULL numeric column becomes 0 and a NULL text column becomes empty instead of failing on DBNull.
                        .ClaveIdioma = IIf(IsDBNull(dr.Item("cve194")), 0, dr.Item("cve194"))
                        .Descripcion = IIf(IsDBNull(dr.Item("txt357")), "", dr.Item("txt357"))
                        .Hablado = IIf(IsDBNull(dr.Item("txt358")), "", dr.Item("txt358"))
                        .Leido = IIf(IsDBNull(dr.Item("txt359")), "", dr.Item("txt359"))
                        .Escrito = IIf(IsDBNull(dr.Item("txt360")), "", dr.Item("txt360"))
                    End With
                    ' Rows are added in the order the query returns them, since the query has no
                    ' ORDER BY.
                    IdiomasTrabajadorInfo.Detalle.Add(Idiomas)
                Next
            End If
            methodResult = IdiomasTrabajadorInfo
        Catch ex As Exception
            ' The new exception keeps only the original message text, not the original exception's
            ' type or stack trace.
            Dim strEx As String = String.Format("CLS_IdiomasTrabajadorDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(strEx)
            Throw New Exception(strEx)
        End Try
        Return methodResult
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns. The header list holds one field, and the detail list
    ''' holds one inner list of five fields per Detalle item.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_IdiomasTrabajadorInfo) As Integer
        Dim methodResult As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim LstFieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    LstFieldValues.Add(New CLS_FieldValues("cve193", .Descripcion, ModEnums.FieldType.eNumeric))        '1
                End With
                Dim LstSubFieldValues As New List(Of List(Of CLS_FieldValues))
                ' An empty Detalle passes an empty outer list to InsertinBook.
                For Each SubEO As EntityObjects.CLS_IdiomasTrabajadorDETInfo In EntityObject.Detalle
                    Dim LstSubFieldValue As New List(Of CLS_FieldValues)
                    With SubEO
                        ' These column names must match the ones GetEntityObject reads, so that a
                        ' saved row reads back into the same properties.
                        LstSubFieldValue.Add(New CLS_FieldValues("cve194", .ClaveIdioma, ModEnums.FieldType.eNumeric))        '1
                        LstSubFieldValue.Add(New CLS_FieldValues("txt357", .Descripcion, ModEnums.FieldType.eText))           ' 2
                        LstSubFieldValue.Add(New CLS_FieldValues("txt358", .Hablado, ModEnums.FieldType.eText))               ' 3
                        LstSubFieldValue.Add(New CLS_FieldValues("txt359", .Leido, ModEnums.FieldType.eText))                 ' 4
                        LstSubFieldValue.Add(New CLS_FieldValues("txt360", .Escrito, ModEnums.FieldType.eText))               ' 5
                    End With
                    LstSubFieldValues.Add(LstSubFieldValue)
                Next
                Return Functions.InsertinBook(BookName, LstFieldValues, LstSubFieldValues, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' This is thrown inside the Try, so the caller receives it re-wrapped as
                ' "CLS_IdiomasTrabajadorDAL.Insert: No recibí un parámetro valido para
                ' IdiomasTrabajador."
                Throw New Exception("No recibí un parámetro valido para IdiomasTrabajador.")
            End If
        Catch ex As Exception
            Dim strEx As String = String.Format("CLS_IdiomasTrabajadorDAL.Insert: {0}", ex.Message)
            Console.WriteLine(strEx)
            Throw New Exception(strEx)
        End Try
        Return methodResult
    End Function

    ''' <summary>
    ''' Builds the same field lists as Insert, field for field, so the two builders must be changed
    ''' together.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_IdiomasTrabajadorInfo) As Integer
        Dim methodResult As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim LstFieldValues As New List(Of CLS_FieldValues)
                    LstFieldValues.Add(New CLS_FieldValues("cve193", EntityObject.Descripcion, ModEnums.FieldType.eNumeric))        '1
                    Dim LstSubFieldValues As New List(Of List(Of CLS_FieldValues))
                    For Each SubEO As EntityObjects.CLS_IdiomasTrabajadorDETInfo In EntityObject.Detalle
                        Dim LstSubFieldValue As New List(Of CLS_FieldValues)
                        With SubEO
                            LstSubFieldValue.Add(New CLS_FieldValues("cve194", .ClaveIdioma, ModEnums.FieldType.eNumeric))        '1
                            LstSubFieldValue.Add(New CLS_FieldValues("txt357", .Descripcion, ModEnums.FieldType.eText))           ' 2
                            LstSubFieldValue.Add(New CLS_FieldValues("txt358", .Hablado, ModEnums.FieldType.eText))               ' 3
                            LstSubFieldValue.Add(New CLS_FieldValues("txt359", .Leido, ModEnums.FieldType.eText))                 ' 4
                            LstSubFieldValue.Add(New CLS_FieldValues("txt360", .Escrito, ModEnums.FieldType.eText))               ' 5
                        End With
                        LstSubFieldValues.Add(LstSubFieldValue)
                    Next
                    ' .Id here refers to EntityObject through the outer With, because the inner
                    ' With SubEO has already ended; it tells UpdateinBook which document to
                    ' overwrite.
                    Return Functions.UpdateinBook(BookName, LstFieldValues, LstSubFieldValues, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para IdiomasTrabajador.")
            End If
        Catch ex As Exception
            ' Follows the same pattern as the other methods: the message is logged to the console
            ' and re-thrown with the method name as a prefix.
            Dim strEx As String = String.Format("CLS_IdiomasTrabajadorDAL.Update: {0}", ex.Message)
            Console.WriteLine(strEx)
            Throw New Exception(strEx)
        End Try
        Return methodResult
    End Function

End Class
End Namespace
