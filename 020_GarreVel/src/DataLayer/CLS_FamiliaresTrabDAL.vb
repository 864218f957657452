' Loads, inserts and updates a record in the "Familiares Trab" book. Each record has one header
' row with a single key field and any number of detail rows, one per relative. Reading queries the
' header and detail tables that the book library resolves from BookName, then copies their columns
' onto a CLS_FamiliaresTrabInfo and its Detalle list. Writing goes the other way: each property
' becomes a CLS_FieldValues holding a column name, a value and a field type. The header list, plus
' one list per detail row, is then handed to InsertinBook or UpdateinBook. Every method wraps a
' failure in a new Exception prefixed with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.DatabaseManager
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.DataServices
Imports GarreVel.EntityObjects
Namespace DataLayer

Public Class CLS_FamiliaresTrabDAL

    ''' <summary>
    ''' BookName is the key the book library uses to resolve the physical tables and to route
    ''' inserts and updates, and every method here passes it.
    ''' </summary>
    Public Const BookName As String = "Familiares Trab"
    Public Const SubSetName As String = "SubSet-Familiares Trab"

    Public Const HeaderTableName As String = "dbENC156"
    Public Const DetailTableName As String = "dbDET156"

    'Cargar un objeto FamiliaresTrab
    Function GetEntityObject(ByVal Id As Integer) As CLS_FamiliaresTrabInfo
        ' Reads the header row for the given document number, then its detail rows, and returns
        ' one populated object. When no header row matches, a new object with default values comes
        ' back instead of Nothing, and its Detalle list still receives any matching detail rows.
        Try
            Dim _table As String
            Dim _detailTable As String
            Dim _sql As String
            Dim _dt As DataTable
            Dim _FamiliaresTrab As CLS_FamiliaresTrabInfo

            ' Both table names come from the book definition at run time, so the two queries
            ' follow whatever tables the book is mapped to.
            _table = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            _detailTable = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            _sql = String.Format("Select * from {0} where num_doc = {1}", _table, Id)
            _dt = SqlHelper.ExecuteDatatable(_sql, CONFIG.SystemConnectionString)

            _FamiliaresTrab = New CLS_FamiliaresTrabInfo

            ' Only the first returned row is read, on the basis that num_doc identifies a single
            ' header.
            If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                _FamiliaresTrab.Id = IIf(IsDBNull(_dt.Rows(0)("Num_Doc")), "", _dt.Rows(0)("Num_Doc"))
                _FamiliaresTrab.Descripcion0 = IIf(IsDBNull(_dt.Rows(0)("cve199")), "", _dt.Rows(0)("cve199"))
            End If

            ' Because of the num_doc>0 condition, an Id of zero or less never loads detail rows.
            ' For example, Id = 0 may still match a header row but leaves Detalle empty.
            _sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", _detailTable, Id)
            _dt = SqlHelper.ExecuteDatatable(_sql, CONFIG.SystemConnectionString)
            Dim _Detalle As New List(Of CLS_FamiliaresTrabDETInfo)
            If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                ' Each detail row becomes one CLS_FamiliaresTrabDETInfo, appended to Detalle in
                ' the order the query returns the rows.
                For Each _dr As DataRow In _dt.Rows
                    Dim _det As New CLS_FamiliaresTrabDETInfo
                    ' Null detail text columns fall back to an empty string, as in the header;
                    ' a null date falls back to 0.
                    _det.Nombre = IIf(IsDBNull(_dr("txt364")), "", _dr("txt364"))
                    _det.Parentesco = IIf(IsDBNull(_dr("txt365")), "", _dr("txt365"))
                    _det.Sexo = IIf(IsDBNull(_dr("txt366")), "", _dr("txt366"))
                    _det.FechaNacimiento = IIf(IsDBNull(_dr("fha367")), 0, _dr("fha367"))
                    _FamiliaresTrab.Detalle.Add(_det)
                Next
            End If

            Return _FamiliaresTrab

        Catch ex As Exception
            ' The original exception is reduced to its message: callers receive a plain Exception
            ' whose text begins with the class and method name, and the same text is echoed to the
            ' console.
            Dim _msg As String = "CLS_FamiliaresTrabDAL.GetEntityObject: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

    'Insertar un nuevo FamiliaresTrab
    Function Insert(ByVal EntityObject As CLS_FamiliaresTrabInfo) As Integer
        ' Builds one header field list and one field list per relative, then lets InsertinBook
        ' create the record and returns its integer result unchanged. Id is not among the header
        ' fields sent.
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim _HeaderTable As New List(Of CLS_FieldValues)
                    With EntityObject
                        _HeaderTable.Add(New CLS_FieldValues("cve199", .Descripcion0, ModEnums.FieldType.cve))
                    End With

                    Dim _DetailsTable As New List(Of List(Of CLS_FieldValues))
                    ' An empty Detalle produces an empty outer list, so the header is still
                    ' written with no detail rows.
                    For Each _Detail In EntityObject.Detalle
                        Dim _DetailFields As New List(Of CLS_FieldValues)
                        With _Detail
                            ' Each detail list holds Nombre, Parentesco, Sexo and FechaNacimiento
                            ' in that order, using the same columns GetEntityObject reads back.
                            _DetailFields.Add(New CLS_FieldValues("txt364", .Nombre, ModEnums.FieldType.txt))
                            _DetailFields.Add(New CLS_FieldValues("txt365", .Parentesco, ModEnums.FieldType.txt))
                            _DetailFields.Add(New CLS_FieldValues("txt366", .Sexo, ModEnums.FieldType.txt))
                            ' The birth date is passed as its CStr text and tagged with the fha
                            ' field type.
                            _DetailFields.Add(New CLS_FieldValues("fha367", CStr(.FechaNacimiento), ModEnums.FieldType.fha))
                        End With
                        _DetailsTable.Add(_DetailFields)
                    Next

                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _HeaderTable, _DetailsTable, CONFIG.SystemConnectionString)

                End With
            Else
                ' A null argument raises this message, which the Catch below prefixes with the
                ' method name.
                Throw New Exception("No recibí un parámetro valido para FamiliaresTrab.")
            End If
        Catch ex As Exception
            Dim _msg As String = "CLS_FamiliaresTrabDAL.Insert: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

    'Actualizar FamiliaresTrab
    Function Update(ByVal EntityObject As CLS_FamiliaresTrabInfo) As Integer
        ' Builds the same header and detail lists as Insert from the current Detalle on every
        ' call, and additionally passes .Id so UpdateinBook can pick the record to change.
        Try

            If Not EntityObject Is Nothing Then
                With EntityObject

                    Dim _HeaderTable As New List(Of CLS_FieldValues)
                    With EntityObject
                        _HeaderTable.Add(New CLS_FieldValues("cve199", .Descripcion0, ModEnums.FieldType.cve))
                    End With

                    Dim _DetailsTable As New List(Of List(Of CLS_FieldValues))
                    For Each _Detail In EntityObject.Detalle
                        Dim _DetailFields As New List(Of CLS_FieldValues)
                        With _Detail
                            _DetailFields.Add(New CLS_FieldValues("txt364", .Nombre, ModEnums.FieldType.txt))
                            _DetailFields.Add(New CLS_FieldValues("txt365", .Parentesco, ModEnums.FieldType.txt))
                            _DetailFields.Add(New CLS_FieldValues("txt366", .Sexo, ModEnums.FieldType.txt))
                            _DetailFields.Add(New CLS_FieldValues("fha367", CStr(.FechaNacimiento), ModEnums.FieldType.fha))
                        End With
                        _DetailsTable.Add(_DetailFields)
                    Next

                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _HeaderTable, _DetailsTable, .Id, CONFIG.SystemConnectionString)

                End With
            Else
                Throw New Exception("No recibí un parámetro valido para FamiliaresTrab.")
            End If

        Catch ex As Exception
            Dim _msg As String = "CLS_FamiliaresTrabDAL.Update: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

End Class
End Namespace
