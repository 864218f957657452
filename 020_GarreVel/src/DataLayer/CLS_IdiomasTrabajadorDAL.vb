' Reads, inserts and updates a record made of one header row and a list of detail lines, mapping
' table columns to and from the entity objects. GetEntityObject resolves the header and detail
' table names through Functions using BookName, queries both by document number, and fills the
' header fields and the Detalle list. Insert and Update flatten the entity into one header field
' list plus one field list per detail line and pass them to Functions with BookName; Update also
' passes the entity Id. Each method writes any exception to the console and rethrows it with its
' own name prefixed.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer

    Public Class CLS_IdiomasTrabajadorDAL

#Region "Declaraciones"

        ''' <summary>
        ''' BookName is the key given to every Functions call; the methods of this class look the
        ''' table names up at run time instead of reading HeaderTableName or DetailTableName.
        ''' </summary>
        Public Const BookName As String = "Idiomas Trabajador"
        Public Const SubSetName As String = "SubSet-Idiomas Trabajador"
        Public Const HeaderTableName As String = "dbENC153"
        Public Const DetailTableName As String = "dbDET153"

#End Region

        ''' <summary>
        ''' If no header row matches, the returned object keeps its default Id and Descripcion, and
        ''' the detail query still runs, so detail lines can come back under an empty header.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_IdiomasTrabajadorInfo

            Dim HEADER As String
            Dim DETAIL As String

            Dim SQLQUERY As String

            Dim dt As DataTable

            Dim _cls_IdiomasTrabajaodInfo As CLS_IdiomasTrabajadorInfo

            Try

                ' Both table names are resolved again on every call, through the system
                ' connection.
                HEADER = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                DETAIL = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                'Aquí comienza el proceso de obtención de la información
                SQLQUERY = String.Format("Select * from {0} where num_doc = {1}", HEADER, Id)

                ' Id is an Integer formatted straight into the query text, so Id 15 gives a filter
                ' of num_doc = 15; only the first returned row is read.
                dt = SqlHelper.ExecuteDatatable(SQLQUERY, CONFIG.SystemConnectionString)

                _cls_IdiomasTrabajaodInfo = New CLS_IdiomasTrabajadorInfo

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    ' IIf evaluates both branches before choosing, and a null column becomes an
                    ' empty string before it is assigned.
                    _cls_IdiomasTrabajaodInfo.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    _cls_IdiomasTrabajaodInfo.Descripcion = IIf(IsDBNull(dt.Rows(0)("cve193")), "", dt.Rows(0)("cve193"))

                End If

                ' The num_doc>0 condition means an Id of 0 or less returns no detail lines, so
                ' Detalle stays empty.
                SQLQUERY = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DETAIL, Id)
                dt = SqlHelper.ExecuteDatatable(SQLQUERY, CONFIG.SystemConnectionString)
                Dim dr As DataRow
                Dim lista As New List(Of CLS_IdiomasTrabajadorDETInfo)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                    For Each dr In dt.Rows

                        Dim IdiomasTrabajadorDET As New CLS_IdiomasTrabajadorDETInfo

                        ' A null key column becomes 0 and null text columns become empty, and the
                        ' lines are added in the order the query returns them.
                        IdiomasTrabajadorDET.ClaveIdioma = IIf(IsDBNull(dr("cve194")), 0, dr("cve194"))
                        IdiomasTrabajadorDET.Descripcion = IIf(IsDBNull(dr("txt357")), "", dr("txt357"))
                        IdiomasTrabajadorDET.Hablado = IIf(IsDBNull(dr("txt358")), "", dr("txt358"))
                        IdiomasTrabajadorDET.Leido = IIf(IsDBNull(dr("txt359")), "", dr("txt359"))
                        IdiomasTrabajadorDET.Escrito = IIf(IsDBNull(dr("txt360")), "", dr("txt360"))

                        _cls_IdiomasTrabajaodInfo.Detalle.Add(IdiomasTrabajadorDET)

                    Next

                End If

                Return _cls_IdiomasTrabajaodInfo

            Catch ex As Exception

                Dim Msg As String

                Msg = String.Format("CLS_IdiomasTrabajadorDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(Msg)

                ' Callers get a new Exception whose message carries the method name and the
                ' original message; the original exception is not attached as the inner exception.
                Throw New Exception(Msg)

            End Try

        End Function

        ''' <summary>
        ''' Only cve193 is sent for the header; the entity's Id is not passed, and the returned
        ''' Integer is whatever InsertinBook returns.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_IdiomasTrabajadorInfo) As Integer

            Try

                If EntityObject IsNot Nothing Then

                    With EntityObject

                        Dim FIELDS As New List(Of CLS_FieldValues)
                        'Con esta instrucción se hace el llenado de los datos del encabezado con la información del renglón único
                        With EntityObject
                            ' cve193 is the same column GetEntityObject reads back into
                            ' Descripcion, so the two mappings must stay in step.
                            FIELDS.Add(New CLS_FieldValues("cve193", .Descripcion, ModEnums.FieldType.Char))
                        End With

                        ' Holds one inner list per detail line, in Detalle order, with the same
                        ' five columns that GetEntityObject reads.
                        Dim DETAIL_FIELDS As New List(Of List(Of CLS_FieldValues))

                        For Each BankDetail As CLS_IdiomasTrabajadorDETInfo In EntityObject.Detalle

                            'Acá se va llenando la tabla del detalle
                            Dim _FieldsDetail As New List(Of CLS_FieldValues)

                            With BankDetail

                                ' ClaveIdioma is sent as Char here, although a null value is read
                                ' back as 0.
                                _FieldsDetail.Add(New CLS_FieldValues("cve194", .ClaveIdioma, ModEnums.FieldType.Char))
                                _FieldsDetail.Add(New CLS_FieldValues("txt357", .Descripcion, ModEnums.FieldType.Varchar))
                                _FieldsDetail.Add(New CLS_FieldValues("txt358", .Hablado, ModEnums.FieldType.Varchar))
                                _FieldsDetail.Add(New CLS_FieldValues("txt359", .Leido, ModEnums.FieldType.Varchar))
                                _FieldsDetail.Add(New CLS_FieldValues("txt360", .Escrito, ModEnums.FieldType.Varchar))

                            End With

                            DETAIL_FIELDS.Add(_FieldsDetail)

                        Next

                        ' An empty Detalle yields an empty DETAIL_FIELDS list, so only the header
                        ' is passed on.
                        Return Functions.InsertinBook(BookName, FIELDS, DETAIL_FIELDS, CONFIG.SystemConnectionString)

                    End With

                Else

                    ' This exception is caught by the Catch below and wrapped, so the caller sees
                    ' "CLS_IdiomasTrabajadorDAL.Insert: No recibí un parámetro valido para
                    ' IdiomasTrabajador."
                    Throw New Exception("No recibí un parámetro valido para IdiomasTrabajador.")

                End If

            Catch ex As Exception

                Dim Msg As String

                Msg = String.Format("CLS_IdiomasTrabajadorDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Msg)

                Throw New Exception(Msg)

            End Try

        End Function

        ''' <summary>
        ''' Uses the same header and detail mapping as Insert; any column change must be made in
        ''' Insert, Update and GetEntityObject together.
        ''' </summary>
        Public Function Update(EntityObject As CLS_IdiomasTrabajadorInfo) As Integer

            Try

                If EntityObject IsNot Nothing Then

                    With EntityObject

                        'Acá se llena en Encabezado
                        Dim FIELDS As New List(Of CLS_FieldValues)
                        'Con esta instrucción se hace el llenado de los datos del encabezado con la información del renglón único

                        With EntityObject
                            FIELDS.Add(New CLS_FieldValues("cve193", .Descripcion, ModEnums.FieldType.Char))
                        End With

                        Dim DETAIL_FIELDS As New List(Of List(Of CLS_FieldValues))

                        For Each IdiomasTrabajadorDet As CLS_IdiomasTrabajadorDETInfo In EntityObject.Detalle

                            Dim _FieldsDetail As New List(Of CLS_FieldValues)

                            With IdiomasTrabajadorDet

                                _FieldsDetail.Add(New CLS_FieldValues("cve194", .ClaveIdioma, ModEnums.FieldType.Char))
                                _FieldsDetail.Add(New CLS_FieldValues("txt357", .Descripcion, ModEnums.FieldType.Varchar))
                                _FieldsDetail.Add(New CLS_FieldValues("txt358", .Hablado, ModEnums.FieldType.Varchar))
                                _FieldsDetail.Add(New CLS_FieldValues("txt359", .Leido, ModEnums.FieldType.Varchar))
                                _FieldsDetail.Add(New CLS_FieldValues("txt360", .Escrito, ModEnums.FieldType.Varchar))

                            End With

                            DETAIL_FIELDS.Add(_FieldsDetail)

                        Next

                        ' .Id comes from the outer With EntityObject and tells UpdateinBook which
                        ' record to replace.
                        Return Functions.UpdateinBook(BookName, FIELDS, DETAIL_FIELDS, .Id, CONFIG.SystemConnectionString)

                    End With

                Else

                    ' As in Insert, this is wrapped by the Catch below and reaches the caller
                    ' prefixed with "CLS_IdiomasTrabajadorDAL.Update: ".
                    Throw New Exception("No recibí un parámetro valido para IdiomasTrabajador.")

                End If

            Catch ex As Exception

                Dim Msg As String

                Msg = String.Format("CLS_IdiomasTrabajadorDAL.Update: {0}", ex.Message)
                Console.WriteLine(Msg)

                ' Like the other methods, the rethrow keeps only the message text.
                Throw New Exception(Msg)

            End Try
        End Function

    End Class

End Namespace
