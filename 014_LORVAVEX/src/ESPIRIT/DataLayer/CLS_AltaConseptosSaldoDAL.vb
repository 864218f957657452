' Loads, inserts and updates records of one named book, which stores its data in a header/detail
' table pair. GetEntityObject looks up the physical header table from the book name at run time,
' selects the row whose num_doc matches the Id and copies its columns into a
' CLS_AltaConseptosSaldoInfo. Insert and Update turn that object back into the same ordered list
' of column, value and field-type entries and pass the list to Functions.InsertinBook or
' Functions.UpdateinBook with the book name. Every method uses the system connection string from
' the global config. Every method also writes a failure to the console and rethrows it as a new
' Exception whose message is prefixed with the class and method name.
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace ESPIRIT.DataLayer
    Public Class CLS_AltaConseptosSaldoDAL
        ''' <summary>
        ''' The book name is the key every method here passes to Functions, both to resolve tables
        ''' and to insert or update, so changing it retargets all three methods at once.
        ''' </summary>
        Public Const BookName As String = "alta conceptos saldo"
        Public Const SubSetName As String = "SubSet-alta conceptos saldo"
        Public Const HeaderTableName As String = "dbENC198"
        Public Const DetailTableName As String = "dbDET198"

        ''' <summary>
        ''' Returns an object in every non-failing case; when no row matches, it is a freshly
        ''' constructed object with its default property values.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_AltaConseptosSaldoInfo
            Dim Query As String
            Dim eRecord As CLS_AltaConseptosSaldoInfo
            Try
                ' The table name comes from the book configuration in the database rather than
                ' from HeaderTableName, so the query follows whatever table the book is mapped to.
                Dim tableName As String = Functions.GetHeaderTableName(BookName, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Id is an Integer, so the text it adds to the query is only digits and an
                ' optional sign; for example, Id 42 gives "where num_doc = 42".
                Query = String.Format("Select * from {0} where num_doc = {1}", tableName, Id)

                Dim DataTable As DataTable = SqlHelper.ExecuteDatatable(Query, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' The object is created before the row check, so a missing record yields an empty
                ' object rather than Nothing, and callers must inspect its properties to tell the
                ' difference.
                eRecord = New CLS_AltaConseptosSaldoInfo

                ' Only the first row is read; any further rows sharing the same num_doc are
                ' ignored.
                If Not DataTable Is Nothing AndAlso DataTable.Rows.Count > 0 Then
                    ' IIf evaluates both arms before choosing and returns Object, so each column
                    ' is read twice and the result is converted to the property's type on
                    ' assignment; a DBNull column becomes an empty string first.
                    eRecord.Id = IIf(IsDBNull(DataTable.Rows(0)("Num_Doc")), "", DataTable.Rows(0)("Num_Doc"))
                    eRecord.Clave = IIf(IsDBNull(DataTable.Rows(0)("cve319")), "", DataTable.Rows(0)("cve319"))
                    eRecord.Descripcion = IIf(IsDBNull(DataTable.Rows(0)("txt540")), "", DataTable.Rows(0)("txt540"))
                    eRecord.TipoConcepto = IIf(IsDBNull(DataTable.Rows(0)("cve320")), "", DataTable.Rows(0)("cve320"))
                    eRecord.Vigente = IIf(IsDBNull(DataTable.Rows(0)("cve321")), "", DataTable.Rows(0)("cve321"))
                    eRecord.Volumen = IIf(IsDBNull(DataTable.Rows(0)("cve322")), "", DataTable.Rows(0)("cve322"))
                    eRecord.Frecuencia = IIf(IsDBNull(DataTable.Rows(0)("cve323")), "", DataTable.Rows(0)("cve323"))
                    eRecord.Impresion = IIf(IsDBNull(DataTable.Rows(0)("cve324")), "", DataTable.Rows(0)("cve324"))
                    eRecord.CalculoISPT = IIf(IsDBNull(DataTable.Rows(0)("cve325")), "", DataTable.Rows(0)("cve325"))
                    eRecord.CuentaAbono = IIf(IsDBNull(DataTable.Rows(0)("cve326")), "", DataTable.Rows(0)("cve326"))
                    eRecord.CuentaCargo = IIf(IsDBNull(DataTable.Rows(0)("cve327")), "", DataTable.Rows(0)("cve327"))
                    ' The numeric num columns map to the quantity and ordering properties that
                    ' Insert and Update write back as Decimal fields.
                    eRecord.CantExentaPesos = IIf(IsDBNull(DataTable.Rows(0)("num311")), "", DataTable.Rows(0)("num311"))
                    eRecord.CantExentaSalMin = IIf(IsDBNull(DataTable.Rows(0)("num312")), "", DataTable.Rows(0)("num312"))
                    eRecord.Consepto1 = IIf(IsDBNull(DataTable.Rows(0)("txt541")), "", DataTable.Rows(0)("txt541"))
                    eRecord.Consepto2 = IIf(IsDBNull(DataTable.Rows(0)("txt542")), "", DataTable.Rows(0)("txt542"))
                    eRecord.Consepto3 = IIf(IsDBNull(DataTable.Rows(0)("txt543")), "", DataTable.Rows(0)("txt543"))
                    eRecord.OrdendeCalculo = IIf(IsDBNull(DataTable.Rows(0)("num313")), "", DataTable.Rows(0)("num313"))
                    eRecord.Variabilidad = IIf(IsDBNull(DataTable.Rows(0)("txt544")), "", DataTable.Rows(0)("txt544"))
                    eRecord.ConceptoRelacionado = IIf(IsDBNull(DataTable.Rows(0)("cve328")), "", DataTable.Rows(0)("cve328"))
                End If

                Return eRecord

            Catch ex As Exception
                ' Only the message survives the rethrow; the original exception's type, stack
                ' trace and inner details are not attached to the new Exception.
                Dim ErrMsg As String = String.Format("CLS_AltaConseptosSaldoDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
        End Function

        ''' <summary>
        ''' Builds the column list from the object and returns InsertinBook's Integer result
        ''' unchanged.
        ''' </summary>
        Public Function Insert(EntityObject As CLS_AltaConseptosSaldoInfo) As Integer
            Try
                ' A Nothing argument raises an exception that this method's own Catch block then
                ' wraps, so the caller sees "CLS_AltaConseptosSaldoDAL.Insert: No recibí el
                ' parámetro de AltaConseptosSaldo.".
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        ' Id is not among the fields, so the record key is left to InsertinBook.
                        ' Each entry pairs a column with its value and a FieldType telling the
                        ' book layer how to treat it.
                        Dim LstFields As New List(Of CLS_FieldValues)

                        With EntityObject
                            LstFields.Add(New CLS_FieldValues("cve319", .Clave, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("txt540", .Descripcion, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("cve320", .TipoConcepto, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve321", .Vigente, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve322", .Volumen, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve323", .Frecuencia, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve324", .Impresion, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve325", .CalculoISPT, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve326", .CuentaAbono, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve327", .CuentaCargo, ModEnums.FieldType.Smallint))
                            ' CStr formats these numeric properties as text using the current
                            ' culture before they are handed to the book layer as Decimal fields.
                            LstFields.Add(New CLS_FieldValues("num311", CStr(.CantExentaPesos), ModEnums.FieldType.Decimal))
                            LstFields.Add(New CLS_FieldValues("num312", CStr(.CantExentaSalMin), ModEnums.FieldType.Decimal))
                            LstFields.Add(New CLS_FieldValues("txt541", .Consepto1, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("txt542", .Consepto2, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("txt543", .Consepto3, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("num313", CStr(.OrdendeCalculo), ModEnums.FieldType.Decimal))
                            LstFields.Add(New CLS_FieldValues("txt544", .Variabilidad, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("cve328", .ConceptoRelacionado, ModEnums.FieldType.Smallint))
                        End With

                        ' The list carries only header columns; no detail rows are supplied for
                        ' this book.
                        Return Functions.InsertinBook(BookName, LstFields, Nothing, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de AltaConseptosSaldo.")
                End If

            Catch ex As Exception
                Dim ErrMsg As String = String.Format("CLS_AltaConseptosSaldoDAL.Insert: {0}", ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
        End Function

        ''' <summary>
        ''' Sends the same eighteen header columns as Insert, in the same order and with the same
        ''' types, so a column added to one list has to be added to the other as well.
        ''' </summary>
        Public Function Update(EntityObject As CLS_AltaConseptosSaldoInfo) As Integer
            Try
                ' As in Insert, a Nothing argument is caught by this method's own handler and
                ' rethrown with the prefixed message.
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim LstFields As New List(Of CLS_FieldValues)

                        With EntityObject
                            LstFields.Add(New CLS_FieldValues("cve319", .Clave, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("txt540", .Descripcion, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("cve320", .TipoConcepto, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve321", .Vigente, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve322", .Volumen, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve323", .Frecuencia, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve324", .Impresion, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve325", .CalculoISPT, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve326", .CuentaAbono, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("cve327", .CuentaCargo, ModEnums.FieldType.Smallint))
                            LstFields.Add(New CLS_FieldValues("num311", CStr(.CantExentaPesos), ModEnums.FieldType.Decimal))
                            LstFields.Add(New CLS_FieldValues("num312", CStr(.CantExentaSalMin), ModEnums.FieldType.Decimal))
                            LstFields.Add(New CLS_FieldValues("txt541", .Consepto1, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("txt542", .Consepto2, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("txt543", .Consepto3, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("num313", CStr(.OrdendeCalculo), ModEnums.FieldType.Decimal))
                            LstFields.Add(New CLS_FieldValues("txt544", .Variabilidad, ModEnums.FieldType.Text))
                            LstFields.Add(New CLS_FieldValues("cve328", .ConceptoRelacionado, ModEnums.FieldType.Smallint))
                        End With

                        ' Id chooses which record UpdateinBook rewrites; it is passed separately
                        ' and is never among the written fields. The Integer result is returned as
                        ' is.
                        Return Functions.UpdateinBook(BookName, LstFields, Nothing, .Id, PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de AltaConseptosSaldo.")
                End If

            Catch ex As Exception
                Dim ErrMsg As String = String.Format("CLS_AltaConseptosSaldoDAL.Insert: {0}", ex.Message)
                Console.WriteLine(ErrMsg)
                Throw New Exception(ErrMsg)
            End Try
        End Function

    End Class
End Namespace
