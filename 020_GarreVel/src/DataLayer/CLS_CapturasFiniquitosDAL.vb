' Loads and saves one record of the "Capturas de finiquitos" book, which has a header row plus any
' number of detail rows. GetEntityObject runs two SELECTs by document number and copies the header
' columns and every detail row into a CLS_CapturasFiniquitosInfo and its Detalle list. Insert and
' Update go the other way: they flatten the same object into column/value/type lists and hand them
' to the shared book helpers InsertinBook and UpdateinBook. All three methods share one column map
' (for example cve333 is ClavedeTrabajador and num331 is MONTO), so a field added to or renamed in
' one method must be changed in the other two.
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Windows.Forms
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace DataLayer
''' <summary>
''' Stateless data-access class: every method resolves tables and reads the connection string from
''' [GLOBAL].CONFIG on each call, so instances hold no data between calls.
''' </summary>
Public Class CLS_CapturasFiniquitosDAL

    ''' <summary>
    ''' Key passed to GetHeaderTableName, GetDetailTableName, InsertinBook and UpdateinBook;
    ''' changing it changes which book's tables are read and written.
    ''' </summary>
    Public Const BookName As String = "Capturas de finiquitos"
    Public Const SubSetName As String = "SubSet-Capturas de finiquitos"




    Public Const HeaderTableName As String = "dbENC201"
    Public Const DetailTableName As String = "dbDET201"


    ''' <summary>
    ''' Returns a new object even when no header row matches Id; in that case its properties keep
    ''' whatever the constructor sets, and detail rows are still loaded for the same Id.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_CapturasFiniquitosInfo
        Try
            ' Physical table names are looked up from BookName at run time, so the queries follow
            ' whatever tables the book is mapped to in the system database.
            Dim tablename As String = GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim detailTableName As String = GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim query As String
            Dim dt As DataTable
            ' Id is an Integer, so the formatted text is always a plain number, e.g. Id 42 gives
            ' "Select * from <header table> where num_doc = 42".
            query = String.Format("Select * from {0} where num_doc = {1}", tablename, Id)

            dt = ExecuteDatatable(query, [GLOBAL].CONFIG.SystemConnectionString)
            Dim objCapturasFiniquitos As New EntityObjects.CLS_CapturasFiniquitosInfo()
            ' A Nothing result or zero rows both skip the mapping without error; if several rows
            ' match, only Rows(0) is used.
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    With objCapturasFiniquitos
                        ' Each header column goes through IIf(IsDBNull(...)); a database NULL
                        ' becomes "" before being assigned to the property.
                        .Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                        .ClavedeTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve333")), "", dt.Rows(0).Item("cve333"))
                        .Nombre = IIf(IsDBNull(dt.Rows(0).Item("txt548")), "", dt.Rows(0).Item("txt548"))
                        .ApellidoPaterno = IIf(IsDBNull(dt.Rows(0).Item("txt549")), "", dt.Rows(0).Item("txt549"))
                        .ApellidoMaterno = IIf(IsDBNull(dt.Rows(0).Item("txt550")), "", dt.Rows(0).Item("txt550"))
                        .RFC = IIf(IsDBNull(dt.Rows(0).Item("txt551")), "", dt.Rows(0).Item("txt551"))
                        .Empresa = IIf(IsDBNull(dt.Rows(0).Item("txt552")), "", dt.Rows(0).Item("txt552"))
                        .SalarioDirecto = IIf(IsDBNull(dt.Rows(0).Item("num324")), "", dt.Rows(0).Item("num324"))
                        .PercepcionMes = IIf(IsDBNull(dt.Rows(0).Item("num325")), "", dt.Rows(0).Item("num325"))
                        .ISPTdeMes = IIf(IsDBNull(dt.Rows(0).Item("num326")), "", dt.Rows(0).Item("num326"))
                        .ClaveDepartamento = IIf(IsDBNull(dt.Rows(0).Item("cve334")), "", dt.Rows(0).Item("cve334"))
                        .Departamento = IIf(IsDBNull(dt.Rows(0).Item("txt553")), "", dt.Rows(0).Item("txt553"))
                        .ClavedePuesto = IIf(IsDBNull(dt.Rows(0).Item("cve335")), "", dt.Rows(0).Item("cve335"))
                        .Puesto = IIf(IsDBNull(dt.Rows(0).Item("txt554")), "", dt.Rows(0).Item("txt554"))
                        ' Date columns are assigned as whatever the DataRow holds, or "" for NULL,
                        ' with no explicit date conversion in this method.
                        .FechadeIngreso = IIf(IsDBNull(dt.Rows(0).Item("fha555")), "", dt.Rows(0).Item("fha555"))
                        .FechadeBaja = IIf(IsDBNull(dt.Rows(0).Item("fha556")), "", dt.Rows(0).Item("fha556"))
                        .Anos = IIf(IsDBNull(dt.Rows(0).Item("num327")), "", dt.Rows(0).Item("num327"))
                        .Meses = IIf(IsDBNull(dt.Rows(0).Item("num328")), "", dt.Rows(0).Item("num328"))
                        .Dias = IIf(IsDBNull(dt.Rows(0).Item("num329")), "", dt.Rows(0).Item("num329"))
                        .ClavedeFiniquito = IIf(IsDBNull(dt.Rows(0).Item("cve336")), "", dt.Rows(0).Item("cve336"))
                        .Finiquito = IIf(IsDBNull(dt.Rows(0).Item("txt557")), "", dt.Rows(0).Item("txt557"))
                        .ClaveCausa = IIf(IsDBNull(dt.Rows(0).Item("cve337")), "", dt.Rows(0).Item("cve337"))
                        .Causa = IIf(IsDBNull(dt.Rows(0).Item("txt558")), "", dt.Rows(0).Item("txt558"))
                        .SeConsiderasuNomina = IIf(IsDBNull(dt.Rows(0).Item("txt559")), "", dt.Rows(0).Item("txt559"))
                        .NumerodeCheque = IIf(IsDBNull(dt.Rows(0).Item("num330")), "", dt.Rows(0).Item("num330"))
                        .FechadeFiniquito = IIf(IsDBNull(dt.Rows(0).Item("fha560")), "", dt.Rows(0).Item("fha560"))
                        .Comentarios = IIf(IsDBNull(dt.Rows(0).Item("txt561")), "", dt.Rows(0).Item("txt561"))
                        .Activo = IIf(IsDBNull(dt.Rows(0).Item("cve346")), "", dt.Rows(0).Item("cve346"))
                    End With
                End If
            End If
            ' The num_doc>0 condition means an Id of 0 or below never returns detail rows, e.g. Id
            ' 0 yields an empty Detalle even if rows with num_doc 0 exist.
            query = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", detailTableName, Id)
            dt = ExecuteDatatable(query, [GLOBAL].CONFIG.SystemConnectionString)
            ' det is declared but rows are added straight to objCapturasFiniquitos.Detalle
            ' instead.
            Dim det As New List(Of EntityObjects.CLS_CapturasFiniquitosDETInfo)
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Detail rows are appended in the order the query returns them; the SELECT has
                    ' no ORDER BY.
                    For Each fila As DataRow In dt.Rows
                        Dim det1 As New EntityObjects.CLS_CapturasFiniquitosDETInfo
                        With det1
                            ' Unlike the header, a NULL in any detail column, including the text
                            ' columns txt563 and txt566, is replaced by 0.
                            .ClaveConsepto = IIf(IsDBNull(fila("cve339")), 0, fila("cve339"))
                            .DescConsepto = IIf(IsDBNull(fila("txt563")), 0, fila("txt563"))
                            .MONTO = IIf(IsDBNull(fila("num331")), 0, fila("num331"))
                            .DIAS = IIf(IsDBNull(fila("num332")), 0, fila("num332"))
                            .HORAS = IIf(IsDBNull(fila("num333")), 0, fila("num333"))
                            .TOTAL = IIf(IsDBNull(fila("num334")), 0, fila("num334"))
                            .TIPO = IIf(IsDBNull(fila("txt566")), 0, fila("txt566"))
                        End With
                        ' Each DataRow becomes its own CLS_CapturasFiniquitosDETInfo, so duplicate
                        ' detail rows in the table produce duplicate entries in Detalle.
                        objCapturasFiniquitos.Detalle.Add(det1)
                    Next
                End If
            End If
            Return objCapturasFiniquitos
        Catch ex As Exception
            Dim str As String = String.Format("CLS_CapturasFiniquitosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(str)
            Throw New System.Exception(str)
        End Try
    End Function

    ''' <summary>
    ''' Returns the Integer that InsertinBook returns, unchanged.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_CapturasFiniquitosInfo) As Integer
        Try

            ' A Nothing argument throws inside the Try, so the caller sees
            ' "CLS_CapturasFiniquitosDAL.Insert: No recibí un parámetro valido para
            ' CapturasFiniquitos." rather than the bare message.
            If Not EntityObject Is Nothing Then
                Dim cm As EntityObjects.CLS_CapturasFiniquitosInfo = EntityObject
                Dim _fields As New List(Of CLS_FieldValues)
                ' Num_Doc is not in this list; only the book name and field values are passed, and
                ' the document number is left to InsertinBook.
                With EntityObject
                    ' Each entry pairs a column name with the property value and a FieldType tag
                    ' (ID, TEXT, NUMBER or DATE); the column names must match the ones
                    ' GetEntityObject reads, or a saved value will not load back into the same
                    ' property.
                    _fields.Add(New CLS_FieldValues("cve333", .ClavedeTrabajador, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt548", .Nombre, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt549", .ApellidoPaterno, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt550", .ApellidoMaterno, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt551", .RFC, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt552", .Empresa, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("num324", .SalarioDirecto, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num325", .PercepcionMes, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num326", .ISPTdeMes, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("cve334", .ClaveDepartamento, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt553", .Departamento, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("cve335", .ClavedePuesto, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt554", .Puesto, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("fha555", .FechadeIngreso, ModEnums.FieldType.DATE))
                    _fields.Add(New CLS_FieldValues("fha556", .FechadeBaja, ModEnums.FieldType.DATE))
                    _fields.Add(New CLS_FieldValues("num327", .Anos, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num328", .Meses, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num329", .Dias, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("cve336", .ClavedeFiniquito, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt557", .Finiquito, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("cve337", .ClaveCausa, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt558", .Causa, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt559", .SeConsiderasuNomina, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("num330", .NumerodeCheque, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("fha560", .FechadeFiniquito, ModEnums.FieldType.DATE))
                    _fields.Add(New CLS_FieldValues("txt561", .Comentarios, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("cve346", .Activo, ModEnums.FieldType.ID))
                End With
                ' _details is a list of rows and each row is a list of field values, one inner
                ' list per Detalle item in Detalle's order; an empty Detalle passes an empty outer
                ' list.
                Dim _details As List(Of List(Of CLS_FieldValues))
                Dim _row As List(Of CLS_FieldValues)
                _details = New List(Of List(Of CLS_FieldValues))
                For Each det1 In EntityObject.Detalle
                    ' A fresh _row is created on each pass, so every detail item gets its own list
                    ' instead of sharing one instance.
                    _row = New List(Of CLS_FieldValues)
                    With det1
                        ' Detail columns must stay in step with the mapping in GetEntityObject
                        ' (cve339, txt563, num331 to num334, txt566).
                        _row.Add(New CLS_FieldValues("cve339", .ClaveConsepto, ModEnums.FieldType.ID))
                        _row.Add(New CLS_FieldValues("txt563", .DescConsepto, ModEnums.FieldType.TEXT))
                        _row.Add(New CLS_FieldValues("num331", .MONTO, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("num332", .DIAS, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("num333", .HORAS, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("num334", .TOTAL, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("txt566", .TIPO, ModEnums.FieldType.TEXT))
                    End With
                    _details.Add(_row)
                Next

                ' The header fields and all detail rows go to InsertinBook in a single call with
                ' the system connection string.
                Return InsertinBook(BookName, _fields, _details, [GLOBAL].CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para CapturasFiniquitos.")
            End If
        Catch ex As Exception
            Dim str As String = String.Format("CLS_CapturasFiniquitosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(str)
            Throw New System.Exception(str)
        End Try
    End Function
    ''' <summary>
    ''' Builds exactly the same header and detail lists as Insert; the only extra input is the
    ''' record number taken from the object's Id.
    ''' </summary>
    Public Overloads Function Update(ByVal EntityObject As EntityObjects.CLS_CapturasFiniquitosInfo) As Integer
        Try
            ' A Nothing argument is reported as "CLS_CapturasFiniquitosDAL.Update: No recibí un
            ' parámetro valido para CapturasFiniquitos.".
            If Not EntityObject Is Nothing Then
                Dim cm As EntityObjects.CLS_CapturasFiniquitosInfo = EntityObject
                Dim _fields As New List(Of CLS_FieldValues)
                With EntityObject
                    ' The same column map as Insert; an edit to either list has to be repeated
                    ' here.
                    _fields.Add(New CLS_FieldValues("cve333", .ClavedeTrabajador, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt548", .Nombre, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt549", .ApellidoPaterno, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt550", .ApellidoMaterno, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt551", .RFC, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt552", .Empresa, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("num324", .SalarioDirecto, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num325", .PercepcionMes, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num326", .ISPTdeMes, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("cve334", .ClaveDepartamento, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt553", .Departamento, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("cve335", .ClavedePuesto, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt554", .Puesto, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("fha555", .FechadeIngreso, ModEnums.FieldType.DATE))
                    _fields.Add(New CLS_FieldValues("fha556", .FechadeBaja, ModEnums.FieldType.DATE))
                    _fields.Add(New CLS_FieldValues("num327", .Anos, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num328", .Meses, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("num329", .Dias, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("cve336", .ClavedeFiniquito, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt557", .Finiquito, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("cve337", .ClaveCausa, ModEnums.FieldType.ID))
                    _fields.Add(New CLS_FieldValues("txt558", .Causa, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("txt559", .SeConsiderasuNomina, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("num330", .NumerodeCheque, ModEnums.FieldType.NUMBER))
                    _fields.Add(New CLS_FieldValues("fha560", .FechadeFiniquito, ModEnums.FieldType.DATE))
                    _fields.Add(New CLS_FieldValues("txt561", .Comentarios, ModEnums.FieldType.TEXT))
                    _fields.Add(New CLS_FieldValues("cve346", .Activo, ModEnums.FieldType.ID))
                End With
                ' Every detail row of the object is sent, so the detail list passed in is the full
                ' set of rows for this record as far as this method is concerned.
                Dim _details As List(Of List(Of CLS_FieldValues))
                Dim _row As List(Of CLS_FieldValues)
                _details = New List(Of List(Of CLS_FieldValues))
                For Each det1 In EntityObject.Detalle
                    _row = New List(Of CLS_FieldValues)
                    With det1
                        _row.Add(New CLS_FieldValues("cve339", .ClaveConsepto, ModEnums.FieldType.ID))
                        _row.Add(New CLS_FieldValues("txt563", .DescConsepto, ModEnums.FieldType.TEXT))
                        _row.Add(New CLS_FieldValues("num331", .MONTO, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("num332", .DIAS, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("num333", .HORAS, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("num334", .TOTAL, ModEnums.FieldType.NUMBER))
                        _row.Add(New CLS_FieldValues("txt566", .TIPO, ModEnums.FieldType.TEXT))
                    End With
                    _details.Add(_row)
                Next
                ' The record to change is identified only by CLng(cm.Id); an Id that cannot be
                ' converted to Long throws here and surfaces with the Update prefix, and the
                ' return value is whatever UpdateinBook returns.
                Return UpdateinBook(BookName, _fields, _details, CLng(cm.Id), [GLOBAL].CONFIG.SystemConnectionString)

            Else
                Throw New Exception("No recibí un parámetro valido para CapturasFiniquitos.")
            End If
        Catch ex As Exception
            Dim str As String = String.Format("CLS_CapturasFiniquitosDAL.Update: {0}", ex.Message)
            Console.WriteLine(str)
            Throw New System.Exception(str)
        End Try
    End Function


End Class
End Namespace
