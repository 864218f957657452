' Loads and saves a "Capturas de finiquitos" record, which is one header row plus any number of
' detail rows. GetEntityObject asks the shared Functions helpers for the physical header and
' detail table names that belong to the book, selects both by num_doc, and copies the columns into
' an info object whose Detalle list gets one item per detail row. Insert and Update work in the
' other direction: they turn the header properties into an ordered list of column, value and type
' entries, and each detail item into a list of its own. They then pass everything, together with
' the book name, to the shared book routines. All three methods use CONFIG.SystemConnectionString,
' and each one writes any failure to the console and rethrows it with the class and method name as
' a prefix.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    ''' <summary>
    ''' Instances hold no fields, only constants, so a caller can create one per operation without
    ''' sharing anything between calls.
    ''' </summary>
    Public Class CLS_CapturasFiniquitosDAL
#Region "Constants"
        ''' <summary>
        ''' Every method here locates its tables, inserts and updates through this book name, so
        ''' changing it points all three methods at a different book.
        ''' </summary>
        Public Const BookName As String = "Capturas de finiquitos"
        Public Const SubSetName As String = "SubSet-Capturas de finiquitos"
        Public Const HeaderTableName As String = "dbENC201"
        Public Const DetailTableName As String = "dbDET201"
#End Region

#Region "Functions"

        ''' <summary>
        ''' Returns a new info object even when no header row matches Id, so a missing record shows
        ''' up as an object with the constructor's defaults rather than as Nothing. Id is typed
        ''' Integer before it is formatted into the query text, so only a number can reach the WHERE
        ''' clause.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_CapturasFiniquitosInfo
            Try
                ' The table names are looked up on each call rather than taken from constants, so
                ' this makes two lookups against the system connection before any data is read.
                Dim _HeaderTableName As String = Functions.GetHeaderTableName(CLS_CapturasFiniquitosDAL.BookName, CONFIG.SystemConnectionString)
                Dim _DetailTableName As String = Functions.GetDetailTableName(CLS_CapturasFiniquitosDAL.BookName, CONFIG.SystemConnectionString)

                Dim R As DataTable
                ' The query uses Select *, so the code below finds columns by name. If a column is
                ' renamed in the table, the DataRow indexer throws, and the Catch block rewraps
                ' that error with this method's name.
                R = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}",
                                                             _HeaderTableName, Id), CONFIG.SystemConnectionString)

                Dim TMP As CLS_CapturasFiniquitosInfo
                TMP = New CLS_CapturasFiniquitosInfo()
                ' Only Rows(0) is read. If more than one header row shares the same num_doc, the
                ' other rows are ignored.
                If Not R Is Nothing AndAlso R.Rows.Count > 0 Then
                    ' IIf evaluates both branches, which does no harm here because reading a
                    ' column that holds DBNull does not throw. IIf returns Object, so each value
                    ' is converted to the property's type on assignment. Header columns that hold
                    ' DBNull become an empty string before that conversion.
                    TMP.Id = IIf(IsDBNull(R.Rows(0)("Num_Doc")), "", R.Rows(0)("Num_Doc"))
                    TMP.ClavedeTrabajador = IIf(IsDBNull(R.Rows(0)("cve333")), "", R.Rows(0)("cve333"))
                    TMP.Nombre = IIf(IsDBNull(R.Rows(0)("txt548")), "", R.Rows(0)("txt548"))
                    TMP.ApellidoPaterno = IIf(IsDBNull(R.Rows(0)("txt549")), "", R.Rows(0)("txt549"))
                    TMP.ApellidoMaterno = IIf(IsDBNull(R.Rows(0)("txt550")), "", R.Rows(0)("txt550"))
                    TMP.RFC = IIf(IsDBNull(R.Rows(0)("txt551")), "", R.Rows(0)("txt551"))
                    TMP.Empresa = IIf(IsDBNull(R.Rows(0)("txt552")), "", R.Rows(0)("txt552"))
                    TMP.SalarioDirecto = IIf(IsDBNull(R.Rows(0)("num324")), "", R.Rows(0)("num324"))
                    TMP.PercepcionMes = IIf(IsDBNull(R.Rows(0)("num325")), "", R.Rows(0)("num325"))
                    TMP.ISPTdeMes = IIf(IsDBNull(R.Rows(0)("num326")), "", R.Rows(0)("num326"))
                    TMP.ClaveDepartamento = IIf(IsDBNull(R.Rows(0)("cve334")), "", R.Rows(0)("cve334"))
                    TMP.Departamento = IIf(IsDBNull(R.Rows(0)("txt553")), "", R.Rows(0)("txt553"))
                    TMP.ClavedePuesto = IIf(IsDBNull(R.Rows(0)("cve335")), "", R.Rows(0)("cve335"))
                    TMP.Puesto = IIf(IsDBNull(R.Rows(0)("txt554")), "", R.Rows(0)("txt554"))
                    ' The fha columns are the ones Insert and Update tag as Fecha, so the dates
                    ' read here make the round trip through the same columns.
                    TMP.FechadeIngreso = IIf(IsDBNull(R.Rows(0)("fha555")), "", R.Rows(0)("fha555"))
                    TMP.FechadeBaja = IIf(IsDBNull(R.Rows(0)("fha556")), "", R.Rows(0)("fha556"))
                    TMP.Anos = IIf(IsDBNull(R.Rows(0)("num327")), "", R.Rows(0)("num327"))
                    TMP.Meses = IIf(IsDBNull(R.Rows(0)("num328")), "", R.Rows(0)("num328"))
                    TMP.Dias = IIf(IsDBNull(R.Rows(0)("num329")), "", R.Rows(0)("num329"))
                    TMP.ClavedeFiniquito = IIf(IsDBNull(R.Rows(0)("cve336")), "", R.Rows(0)("cve336"))
                    TMP.Finiquito = IIf(IsDBNull(R.Rows(0)("txt557")), "", R.Rows(0)("txt557"))
                    TMP.ClaveCausa = IIf(IsDBNull(R.Rows(0)("cve337")), "", R.Rows(0)("cve337"))
                    TMP.Causa = IIf(IsDBNull(R.Rows(0)("txt558")), "", R.Rows(0)("txt558"))
                    TMP.SeConsiderasuNomina = IIf(IsDBNull(R.Rows(0)("txt559")), "", R.Rows(0)("txt559"))
                    TMP.NumerodeCheque = IIf(IsDBNull(R.Rows(0)("num330")), "", R.Rows(0)("num330"))
                    TMP.FechadeFiniquito = IIf(IsDBNull(R.Rows(0)("fha560")), "", R.Rows(0)("fha560"))
                    TMP.Comentarios = IIf(IsDBNull(R.Rows(0)("txt561")), "", R.Rows(0)("txt561"))
                    ' Activo is read from cve346, which Insert and Update write back with the
                    ' Entero type.
                    TMP.Activo = IIf(IsDBNull(R.Rows(0)("cve346")), "", R.Rows(0)("cve346"))
                End If
                ' The extra num_doc>0 condition means an Id of 0 or below never returns detail
                ' rows. For example, Id = 0 fails the first test, so Detalle stays empty even if
                ' rows with num_doc 0 exist.
                R = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", _DetailTableName, Id), CONFIG.SystemConnectionString)

                Dim Detail As List(Of CLS_CapturasFiniquitosDETInfo)
                Detail = New List(Of CLS_CapturasFiniquitosDETInfo)

                If Not R Is Nothing AndAlso R.Rows.Count > 0 Then
                    ' The query has no ORDER BY, so detail items are appended in whatever order
                    ' the database returns the rows. This step relies on the info object's
                    ' constructor leaving Detalle non-null.
                    For Each DR As DataRow In R.Rows
                        Dim TMPDET As CLS_CapturasFiniquitosDETInfo
                        TMPDET = New CLS_CapturasFiniquitosDETInfo()
                        ' In detail rows a DBNull column becomes 0, not the empty string used for
                        ' header columns, before conversion to the property type.
                        TMPDET.ClaveConsepto = IIf(IsDBNull(DR("cve339")), 0, DR("cve339"))
                        TMPDET.DescConsepto = IIf(IsDBNull(DR("txt563")), 0, DR("txt563"))
                        TMPDET.MONTO = IIf(IsDBNull(DR("num331")), 0, DR("num331"))
                        TMPDET.DIAS = IIf(IsDBNull(DR("num332")), 0, DR("num332"))
                        TMPDET.HORAS = IIf(IsDBNull(DR("num333")), 0, DR("num333"))
                        TMPDET.TOTAL = IIf(IsDBNull(DR("num334")), 0, DR("num334"))
                        TMPDET.TIPO = IIf(IsDBNull(DR("txt566")), 0, DR("txt566"))
                        ' Items go straight into the returned object's Detalle list, so the caller
                        ' sees them through TMP.
                        TMP.Detalle.Add(TMPDET)
                    Next
                End If
                Return TMP

            Catch ex As Exception
                ' The new exception carries only the text of the original message and no inner
                ' exception, so callers get a plain Exception without the original type or stack
                ' trace.
                Dim _msg As String = String.Format("CLS_CapturasFiniquitosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(_msg)
                Throw New System.Exception(_msg)
            End Try

        End Function

        ''' <summary>
        ''' Returns whatever Functions.InsertinBook returns for the new record. EntityObject.Id is
        ''' not part of the field list, so the value it holds at this point is not sent as a column.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_CapturasFiniquitosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    Dim FieldValues As List(Of CLS_FieldValues)
                    FieldValues = New List(Of CLS_FieldValues)
                    With EntityObject
                        ' These column names and type tags match the reads in GetEntityObject and
                        ' the list in Update, so a column added or renamed in one place has to
                        ' change in all three. The prefix decides the tag: cve columns go as
                        ' Entero, num as Decimal, txt as Cadena and fha as Fecha.
                        FieldValues.Add(New CLS_FieldValues("cve333", .ClavedeTrabajador, ModEnums.FieldType.Entero))
                        FieldValues.Add(New CLS_FieldValues("txt548", .Nombre, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("txt549", .ApellidoPaterno, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("txt550", .ApellidoMaterno, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("txt551", .RFC, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("txt552", .Empresa, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("num324", .SalarioDirecto, ModEnums.FieldType.Decimal))
                        FieldValues.Add(New CLS_FieldValues("num325", .PercepcionMes, ModEnums.FieldType.Decimal))
                        FieldValues.Add(New CLS_FieldValues("num326", .ISPTdeMes, ModEnums.FieldType.Decimal))
                        FieldValues.Add(New CLS_FieldValues("cve334", .ClaveDepartamento, ModEnums.FieldType.Entero))
                        FieldValues.Add(New CLS_FieldValues("txt553", .Departamento, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("cve335", .ClavedePuesto, ModEnums.FieldType.Entero))
                        FieldValues.Add(New CLS_FieldValues("txt554", .Puesto, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("fha555", .FechadeIngreso, ModEnums.FieldType.Fecha))
                        FieldValues.Add(New CLS_FieldValues("fha556", .FechadeBaja, ModEnums.FieldType.Fecha))
                        FieldValues.Add(New CLS_FieldValues("num327", .Anos, ModEnums.FieldType.Decimal))
                        FieldValues.Add(New CLS_FieldValues("num328", .Meses, ModEnums.FieldType.Decimal))
                        FieldValues.Add(New CLS_FieldValues("num329", .Dias, ModEnums.FieldType.Decimal))
                        FieldValues.Add(New CLS_FieldValues("cve336", .ClavedeFiniquito, ModEnums.FieldType.Entero))
                        FieldValues.Add(New CLS_FieldValues("txt557", .Finiquito, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("cve337", .ClaveCausa, ModEnums.FieldType.Entero))
                        FieldValues.Add(New CLS_FieldValues("txt558", .Causa, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("txt559", .SeConsiderasuNomina, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("num330", .NumerodeCheque, ModEnums.FieldType.Decimal))
                        FieldValues.Add(New CLS_FieldValues("fha560", .FechadeFiniquito, ModEnums.FieldType.Fecha))
                        FieldValues.Add(New CLS_FieldValues("txt561", .Comentarios, ModEnums.FieldType.Cadena))
                        FieldValues.Add(New CLS_FieldValues("cve346", .Activo, ModEnums.FieldType.Entero))
                    End With

                    ' Builds one inner list per detail item, in the same order as Detalle. An
                    ' empty Detalle gives an empty outer list, and the header fields are still
                    ' sent.
                    Dim FieldValuesDET As List(Of List(Of CLS_FieldValues))
                    FieldValuesDET = New List(Of List(Of CLS_FieldValues))
                    ' If Detalle is Nothing, the loop throws, and that error reaches the caller as
                    ' an exception prefixed with "CLS_CapturasFiniquitosDAL.Insert".
                    For Each _CLS_CapturasFiniquitosDET As CLS_CapturasFiniquitosDETInfo In EntityObject.Detalle
                        Dim TMPFieldValues As List(Of CLS_FieldValues)
                        TMPFieldValues = New List(Of CLS_FieldValues)
                        With _CLS_CapturasFiniquitosDET
                            ' Each detail item produces the same seven entries in the same order
                            ' that GetEntityObject reads them.
                            TMPFieldValues.Add(New CLS_FieldValues("cve339", .ClaveConsepto, ModEnums.FieldType.Entero))
                            TMPFieldValues.Add(New CLS_FieldValues("txt563", .DescConsepto, ModEnums.FieldType.Cadena))
                            TMPFieldValues.Add(New CLS_FieldValues("num331", .MONTO, ModEnums.FieldType.Decimal))
                            TMPFieldValues.Add(New CLS_FieldValues("num332", .DIAS, ModEnums.FieldType.Decimal))
                            TMPFieldValues.Add(New CLS_FieldValues("num333", .HORAS, ModEnums.FieldType.Decimal))
                            TMPFieldValues.Add(New CLS_FieldValues("num334", .TOTAL, ModEnums.FieldType.Decimal))
                            TMPFieldValues.Add(New CLS_FieldValues("txt566", .TIPO, ModEnums.FieldType.Cadena))
                        End With
                        FieldValuesDET.Add(TMPFieldValues)
                    Next

                    ' The book name selects the destination, and InsertinBook receives the header
                    ' entries and the nested detail entries in a single call.
                    Return Functions.InsertinBook(CLS_CapturasFiniquitosDAL.BookName, FieldValues, FieldValuesDET,
                                                  CONFIG.SystemConnectionString)
                Else
                    ' This exception is thrown inside the Try, so the caller sees it after the
                    ' Catch rewraps it: "CLS_CapturasFiniquitosDAL.Insert: No recibí un parámetro
                    ' valido para CapturasFiniquitos."
                    Throw New System.Exception("No recibí un parámetro valido para CapturasFiniquitos.")
                End If
            Catch ex As Exception
                Dim _msg As String = String.Format("CLS_CapturasFiniquitosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(_msg)
                Throw New System.Exception(_msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds the same header and detail lists as Insert and passes EntityObject.Id to identify
        ''' the record. It returns whatever Functions.UpdateinBook returns.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_CapturasFiniquitosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim FieldValues As List(Of CLS_FieldValues)
                        FieldValues = New List(Of CLS_FieldValues)
                        ' This inner With refers to the same object as the outer one. The outer
                        ' block is what lets .Id in the final call resolve after the inner block
                        ' has ended.
                        With EntityObject
                            FieldValues.Add(New CLS_FieldValues("cve333", .ClavedeTrabajador, ModEnums.FieldType.Entero))
                            FieldValues.Add(New CLS_FieldValues("txt548", .Nombre, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("txt549", .ApellidoPaterno, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("txt550", .ApellidoMaterno, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("txt551", .RFC, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("txt552", .Empresa, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("num324", .SalarioDirecto, ModEnums.FieldType.Decimal))
                            FieldValues.Add(New CLS_FieldValues("num325", .PercepcionMes, ModEnums.FieldType.Decimal))
                            FieldValues.Add(New CLS_FieldValues("num326", .ISPTdeMes, ModEnums.FieldType.Decimal))
                            FieldValues.Add(New CLS_FieldValues("cve334", .ClaveDepartamento, ModEnums.FieldType.Entero))
                            FieldValues.Add(New CLS_FieldValues("txt553", .Departamento, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("cve335", .ClavedePuesto, ModEnums.FieldType.Entero))
                            FieldValues.Add(New CLS_FieldValues("txt554", .Puesto, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("fha555", .FechadeIngreso, ModEnums.FieldType.Fecha))
                            FieldValues.Add(New CLS_FieldValues("fha556", .FechadeBaja, ModEnums.FieldType.Fecha))
                            FieldValues.Add(New CLS_FieldValues("num327", .Anos, ModEnums.FieldType.Decimal))
                            FieldValues.Add(New CLS_FieldValues("num328", .Meses, ModEnums.FieldType.Decimal))
                            FieldValues.Add(New CLS_FieldValues("num329", .Dias, ModEnums.FieldType.Decimal))
                            FieldValues.Add(New CLS_FieldValues("cve336", .ClavedeFiniquito, ModEnums.FieldType.Entero))
                            FieldValues.Add(New CLS_FieldValues("txt557", .Finiquito, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("cve337", .ClaveCausa, ModEnums.FieldType.Entero))
                            FieldValues.Add(New CLS_FieldValues("txt558", .Causa, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("txt559", .SeConsiderasuNomina, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("num330", .NumerodeCheque, ModEnums.FieldType.Decimal))
                            FieldValues.Add(New CLS_FieldValues("fha560", .FechadeFiniquito, ModEnums.FieldType.Fecha))
                            FieldValues.Add(New CLS_FieldValues("txt561", .Comentarios, ModEnums.FieldType.Cadena))
                            FieldValues.Add(New CLS_FieldValues("cve346", .Activo, ModEnums.FieldType.Entero))
                        End With

                        Dim FieldValuesDET As List(Of List(Of CLS_FieldValues))
                        FieldValuesDET = New List(Of List(Of CLS_FieldValues))
                        ' The detail lists are rebuilt from the full current contents of Detalle,
                        ' so the call sends every item the object holds now, not only the items
                        ' that changed.
                        For Each _CLS_CapturasFiniquitosDET As CLS_CapturasFiniquitosDETInfo In EntityObject.Detalle
                            Dim TMPFieldValues As List(Of CLS_FieldValues)
                            TMPFieldValues = New List(Of CLS_FieldValues)
                            With _CLS_CapturasFiniquitosDET
                                TMPFieldValues.Add(New CLS_FieldValues("cve339", .ClaveConsepto, ModEnums.FieldType.Entero))
                                TMPFieldValues.Add(New CLS_FieldValues("txt563", .DescConsepto, ModEnums.FieldType.Cadena))
                                TMPFieldValues.Add(New CLS_FieldValues("num331", .MONTO, ModEnums.FieldType.Decimal))
                                TMPFieldValues.Add(New CLS_FieldValues("num332", .DIAS, ModEnums.FieldType.Decimal))
                                TMPFieldValues.Add(New CLS_FieldValues("num333", .HORAS, ModEnums.FieldType.Decimal))
                                TMPFieldValues.Add(New CLS_FieldValues("num334", .TOTAL, ModEnums.FieldType.Decimal))
                                TMPFieldValues.Add(New CLS_FieldValues("txt566", .TIPO, ModEnums.FieldType.Cadena))
                            End With
                            FieldValuesDET.Add(TMPFieldValues)
                        Next
                        ' The .Id passed here is the same value GetEntityObject fills from
                        ' Num_Doc, so an object that was loaded and then edited is written back to
                        ' the same record.
                        Return Functions.UpdateinBook(CLS_CapturasFiniquitosDAL.BookName, FieldValues, FieldValuesDET, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' Like the check in Insert, a Nothing argument is reported through the Catch
                    ' below, with "CLS_CapturasFiniquitosDAL.Update" as the prefix.
                    Throw New System.Exception("No recibí un parámetro valido para CapturasFiniquitos.")
                End If

            Catch ex As Exception
                ' Uses the same console write and rethrow pattern as the other methods, so every
                ' failure in this class reaches the caller as a plain Exception whose message
                ' names the class and method.
                Dim _msg As String = String.Format("CLS_CapturasFiniquitosDAL.Update: {0}", ex.Message)
                Console.WriteLine(_msg)
                Throw New System.Exception(_msg)
            End Try

        End Function

#End Region

    End Class
End Namespace
