' Loads, inserts and updates one header-and-detail document of the "Acumula Contratos" book, keyed
' by its num_doc number. GetEntityObject resolves the real header and detail table names from
' BookName through the eBOOK functions. It then reads one header row and every matching detail row
' into a CLS_AcomulaContratosInfo with its Detalle list. Insert and Update go the other way,
' flattening the entity into column/value/type triples and handing them to the eBOOK insert and
' update functions. All three methods share only the constants and the system connection string,
' and each rethrows any failure with its own class and method name in front.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
Public Class CLS_AcomulaContratosDAL
    ''' <summary>
    ''' Key the eBOOK functions use to find this book's tables and to insert or update it, so it
    ''' must match the book's configured name.
    ''' </summary>
    Public Const BookName As String = "Acumula Contratos"
    Public Const SubSetName As String = "SubSet-Acumula Contratos"
    Public Const HeaderTableName As String = "dbENC165"
    Public Const DetailTableName As String = "dbDET165"

    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_AcomulaContratosInfo
        Try
            ' The queried tables come from the book configuration looked up by BookName, not from
            ' the table-name constants above.
            Dim TableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim DetailTable As String = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim dt As DataTable

            ' Id is an Integer written straight into the SQL text, so Id = 42 gives "Select * from
            ' <header table> where num_doc = 42".
            dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where " & _
                        "num_doc = {1}", TableName, CStr(Id)), _
                        [GLOBAL].CONFIG.SystemConnectionString)

            Dim _Entity As New EntityObjects.CLS_AcomulaContratosInfo

            If Not dt Is Nothing Then
                ' Only the first returned header row is read; if there is none, the entity keeps
                ' its default Id and Descripcion, but the detail query below still runs.
                If dt.Rows.Count > 0 Then
                    _Entity.Id = CInt(IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc")))
                    _Entity.Descripcion = CStr(IIf(IsDBNull(dt.Rows(0)("txt390")), "", dt.Rows(0)("txt390")))
                End If
            End If

            ' The extra num_doc>0 test means an Id of 0 or below always yields an empty Detalle,
            ' even if detail rows with that num_doc exist.
            dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} " & _
                        "where (num_doc>0)and(num_doc={1})", _
                        DetailTable, CStr(Id)), [GLOBAL].CONFIG.SystemConnectionString)

            Dim ListDetail As New List(Of EntityObjects.CLS_AcomulaContratosDETInfo)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    Dim _Det As EntityObjects.CLS_AcomulaContratosDETInfo
                    ' Each detail row becomes one detail object, appended in the order the
                    ' database returns them, since the query has no ORDER BY.
                    For Each Row As DataRow In dt.Rows
                        _Det = New EntityObjects.CLS_AcomulaContratosDETInfo
                        ' In the text fields, a null column becomes an empty string.
                        _Det.Clave = CStr(IIf(IsDBNull(Row("cve214")), "", Row("cve214")))
                        _Det.Paterno = CStr(IIf(IsDBNull(Row("txt391")), "", Row("txt391")))
                        _Det.Materno = CStr(IIf(IsDBNull(Row("txt392")), "", Row("txt392")))
                        _Det.Nombre = CStr(IIf(IsDBNull(Row("txt393")), "", Row("txt393")))
                        ' Null date columns become Date.MinValue and null numeric columns become
                        ' 0, so a caller cannot tell a missing value from a stored minimum date or
                        ' zero.
                        _Det.UltimoContrato = CDate(IIf(IsDBNull(Row("fha394")), Date.MinValue, Row("fha394")))
                        _Det.Duracion = CDbl(IIf(IsDBNull(Row("num214")), 0, Row("num214")))
                        _Det.FechaFin = CDate(IIf(IsDBNull(Row("fha395")), Date.MinValue, Row("fha395")))
                        _Det.Estado = CStr(IIf(IsDBNull(Row("txt396")), "", Row("txt396")))
                        _Det.DiasAcomulados = CDbl(IIf(IsDBNull(Row("num215")), 0, Row("num215")))
                        _Det.FechaUltimoContrato = CDate(IIf(IsDBNull(Row("fha397")), Date.MinValue, Row("fha397")))
                        _Entity.Detalle.Add(_Det)
                    Next
                End If
            End If

            Return (_Entity)
        Catch ex As Exception
            ' The new exception carries only the message text, with no inner exception, so the
            ' original exception type and stack trace are not kept. The message is also written to
            ' the console first.
            Dim msg As String = String.Format("CLS_AcomulaContratosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds one header field list and one field list per detail object, then lets InsertinBook
    ''' write them; the return value is whatever InsertinBook returns.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_AcomulaContratosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim HeaderFields As New List(Of Common.DataLayer.CLS_FieldValues)
                    ' The header carries only the description; the Id is not sent on insert.
                    HeaderFields.Add(New Common.DataLayer.CLS_FieldValues("txt390", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.Text))

                    Dim DetailFields As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                    Dim DetailRecord As List(Of Common.DataLayer.CLS_FieldValues)
                    ' An empty Detalle produces an empty outer list, so only the header fields are
                    ' passed.
                    For Each Det As EntityObjects.CLS_AcomulaContratosDETInfo In EntityObject.Detalle
                        DetailRecord = New List(Of Common.DataLayer.CLS_FieldValues)
                        With Det
                            ' These ten column names and types must stay in step with the column
                            ' mapping in GetEntityObject and in Update, or values will be written
                            ' to one column and read back from another.
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("cve214", .Clave, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt391", .Paterno, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt392", .Materno, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt393", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            ' Dates are passed as stored, so a Date.MinValue that came from a null
                            ' column on read goes back to the book functions unchanged.
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("fha394", .UltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Dated))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("num214", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.Float))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("fha395", .FechaFin, eBOOK.DataLayer.ModEnums.FieldType.Dated))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt396", .Estado, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("num215", .DiasAcomulados, eBOOK.DataLayer.ModEnums.FieldType.Float))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("fha397", .FechaUltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Dated))
                        End With
                        DetailFields.Add(DetailRecord)
                    Next
                    Return (eBOOK.DataLayer.Functions.InsertinBook(BookName, HeaderFields, DetailFields, [GLOBAL].CONFIG.SystemConnectionString))
                End With
            Else
                ' This exception is caught by the Catch below and rewrapped, so callers see
                ' "CLS_AcomulaContratosDAL.Insert: " followed by this text.
                Throw New Exception("No recibí un parámetro valido para AcomulaContratos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_AcomulaContratosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors Insert field for field; the only difference is that the entity's Id is passed so
    ''' UpdateinBook knows which document to change.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_AcomulaContratosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim HeaderFields As New List(Of Common.DataLayer.CLS_FieldValues)
                    HeaderFields.Add(New Common.DataLayer.CLS_FieldValues("txt390", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.Text))

                    Dim DetailFields As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                    Dim DetailRecord As List(Of Common.DataLayer.CLS_FieldValues)
                    For Each Det As EntityObjects.CLS_AcomulaContratosDETInfo In EntityObject.Detalle
                        DetailRecord = New List(Of Common.DataLayer.CLS_FieldValues)
                        With Det
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("cve214", .Clave, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt391", .Paterno, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt392", .Materno, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt393", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("fha394", .UltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Dated))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("num214", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.Float))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("fha395", .FechaFin, eBOOK.DataLayer.ModEnums.FieldType.Dated))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("txt396", .Estado, eBOOK.DataLayer.ModEnums.FieldType.Text))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("num215", .DiasAcomulados, eBOOK.DataLayer.ModEnums.FieldType.Float))
                            DetailRecord.Add(New Common.DataLayer.CLS_FieldValues("fha397", .FechaUltimoContrato, eBOOK.DataLayer.ModEnums.FieldType.Dated))
                        End With
                        DetailFields.Add(DetailRecord)
                    Next
                    ' .Id here is the entity's Id from the With block, normally the num_doc that
                    ' GetEntityObject loaded.
                    Return (eBOOK.DataLayer.Functions.UpdateinBook(BookName, HeaderFields, DetailFields, .Id, [GLOBAL].CONFIG.SystemConnectionString))
                End With
            Else
                ' As in Insert, a null entity ends up as a rewrapped exception whose message
                ' starts with "CLS_AcomulaContratosDAL.Update: ".
                Throw New Exception("No recibí un parámetro valido para AcomulaContratos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_AcomulaContratosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
