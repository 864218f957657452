' Reads and writes one integration-type record, made of a header row and its detail rows, in a
' generic book store where both tables share num_doc. GetEntityObject looks up the physical table
' names for the book, queries both tables by Id, and maps generic columns such as txt4, cve6 and
' num1 onto the entity and its Detalle list. Insert and Update do the reverse: they pack the same
' columns into CLS_FieldValues lists and pass them, keyed by BookName, to InsertinBook or
' UpdateinBook. The column-to-property mapping is repeated in all three methods and must match in
' each, or a written value is read back into another property.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions

Namespace DataLayer
    ''' <summary>
    ''' DAL para el objeto de negocio: CLS_TiposintegracionInfo
    ''' </summary>
    Public Class CLS_TiposintegracionDAL
        ''' <summary>
        ''' Book key passed to the table-name lookups and to InsertinBook and UpdateinBook; all
        ''' three methods locate their storage through this string.
        ''' </summary>
        Public Const BookName As String = "tipos de integracion"
        Public Const SubSetName As String = "SubSet-tipos de integracion"
        Public Const HeaderTableName As String = "dbENC4"
        Public Const DetailTableName As String = "dbDET4"

        ''' <summary>
        ''' Este método se encarga de obtener un objeto de tipo CLS_TiposintegracionInfo
        ''' </summary>
        ''' <param name="Id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_TiposintegracionInfo
            Dim cmdText As String
            Dim HeaderDataTable As DataTable
            Dim EntityObject As CLS_TiposintegracionInfo
            ' These locals have the same names as the class constants and hide them, so the
            ' queries below use the names looked up at run time.
            Dim HeaderTableName As String
            Dim DetailTableName As String

            Try
                'inicializamos
                HeaderTableName = GetHeaderTableName(BookName, SystemConnectionString)
                DetailTableName = GetDetailTableName(BookName, SystemConnectionString)

                ' Id is formatted into the SQL as an integer; for example, Id 15 gives "Select *
                ' from <header> where Num_doc = 15".
                cmdText = String.Format("Select * from {0} where Num_doc = {1}", HeaderTableName, Id)
                HeaderDataTable = SqlHelper.ExecuteDatatable(cmdText, SystemConnectionString)

                'inicializamos encabezado
                EntityObject = New CLS_TiposintegracionInfo

                ' With no matching header row, the method still returns a new entity that holds
                ' only its constructor defaults, not Nothing, so a null check cannot detect a
                ' missing record.
                If HeaderDataTable IsNot Nothing AndAlso HeaderDataTable.Rows.Count > 0 Then
                    'Datatable tiene, al menos la fila del encabezado
                    With HeaderDataTable

                        ' Only the first row is read; a null becomes "" for text columns and 0 for
                        ' numeric ones such as num1 and refunica.
                        EntityObject.Id = IIf(IsDBNull(.Rows(0).Item("num_doc")), "", .Rows(0).Item("num_doc"))
                        EntityObject.Descripción = IIf(IsDBNull(.Rows(0).Item("txt4")), "", .Rows(0).Item("txt4"))
                        EntityObject.Clave = IIf(IsDBNull(.Rows(0).Item("cve6")), "", .Rows(0).Item("cve6"))
                        EntityObject.Tipo = IIf(IsDBNull(.Rows(0).Item("cve7")), "", .Rows(0).Item("cve7"))
                        EntityObject.CuotaFija = IIf(IsDBNull(.Rows(0).Item("num1")), 0, .Rows(0).Item("num1"))
                        EntityObject.claveempresa = IIf(IsDBNull(.Rows(0).Item("clave_empresa")), "", .Rows(0).Item("clave_empresa"))
                        EntityObject.refunica = IIf(IsDBNull(.Rows(0).Item("refunica")), 0, .Rows(0).Item("refunica"))
                        EntityObject.INTEGRA = IIf(IsDBNull(.Rows(0).Item("INTEGRA")), "", .Rows(0).Item("INTEGRA"))

                    End With

                End If

                ' The num_doc>0 guard means an Id of zero or less loads no details; for example,
                ' Id 0 gives (0>0), which matches nothing. This query runs even when no header was
                ' found.
                cmdText = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName,
                                        CType(Id, Integer))
                ' The header DataTable variable is reused for the detail rows; the header values
                ' were already copied out above.
                HeaderDataTable = SqlHelper.ExecuteDatatable(cmdText, SystemConnectionString)


                Dim DetailEntityObjectList = New List(Of CLS_TiposintegracionDETInfo)
                'obtener los detalles
                If HeaderDataTable IsNot Nothing AndAlso HeaderDataTable.Rows.Count > 0 Then

                    For Each dr As DataRow In HeaderDataTable.Rows

                        Dim DetailEntityObject = New CLS_TiposintegracionDETInfo
                        With DetailEntityObject
                            ' Every detail column, cve9 included, defaults to 0 when null.
                            .Antiguedad = IIf(IsDBNull(dr("cve9")), 0, dr("cve9"))
                            .Diasdeaguinaldo = IIf(IsDBNull(dr("num2")), 0, dr("num2"))
                            .Diasvacaciones = IIf(IsDBNull(dr("num3")), 0, dr("num3"))
                            .Porcentajeprima = IIf(IsDBNull(dr("num4")), 0, dr("num4"))
                            .Pextras = IIf(IsDBNull(dr("num5")), 0, dr("num5"))
                            .Pextrasdias = IIf(IsDBNull(dr("num6")), 0, dr("num6"))
                            .Factor = IIf(IsDBNull(dr("num7")), 0, dr("num7"))
                            .Cuotafija = IIf(IsDBNull(dr("num8")), 0, dr("num8"))
                            .Variable = IIf(IsDBNull(dr("variable")), 0, dr("variable"))
                            .Importe_Anual = IIf(IsDBNull(dr("Importe_Anual")), 0, dr("Importe_Anual"))
                        End With

                        ' Rows are added in whatever order the database returns them, since the
                        ' SQL has no ORDER BY; Detalle must already exist on a new entity for this
                        ' Add to succeed.
                        EntityObject.Detalle.Add(DetailEntityObject)
                    Next

                End If

                Return EntityObject
            Catch ex As Exception
                ' Any failure, such as a missing column or a failed conversion, is written to the
                ' console and rethrown as a plain Exception whose message is prefixed with the
                ' method name; the original exception is not attached as InnerException, so
                ' callers lose its type and stack trace.
                Dim errMsg As String = String.Format("CLS_TiposintegracionDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try

        End Function

        ''' <summary>
        ''' Returns the Id that InsertinBook yields for the new record. A Nothing argument throws,
        ''' and the catch turns it into "CLS_TiposintegracionDAL.Insert: No recibí el parámetro de
        ''' .".
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_TiposintegracionInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then

                    Dim HeaderFields = New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Header pairs use the two-argument constructor, so no field type is given
                        ' here, unlike the numeric detail columns.
                        HeaderFields.Add(New CLS_FieldValues("num_doc", .Id))
                        HeaderFields.Add(New CLS_FieldValues("txt4", .Descripción))
                        HeaderFields.Add(New CLS_FieldValues("cve6", .Clave))
                        HeaderFields.Add(New CLS_FieldValues("cve7", .Tipo))
                        HeaderFields.Add(New CLS_FieldValues("num1", .CuotaFija))
                        HeaderFields.Add(New CLS_FieldValues("clave_empresa", .claveempresa))
                        HeaderFields.Add(New CLS_FieldValues("refunica", .refunica))
                        HeaderFields.Add(New CLS_FieldValues("INTEGRA", .INTEGRA))
                    End With

                    ' One inner list is built per Detalle item, in list order; an empty Detalle
                    ' gives an empty outer list, so only the header is passed on.
                    Dim DetailFieldsList = New List(Of List(Of CLS_FieldValues))
                    For Each Detail In EntityObject.Detalle
                        Dim DetailFields = New List(Of CLS_FieldValues)
                        With Detail
                            ' cve9 is the only detail column sent without a FieldType; num2
                            ' through Importe_Anual are all marked Numérico.
                            DetailFields.Add(New CLS_FieldValues("cve9", .Antiguedad))
                            DetailFields.Add(New CLS_FieldValues("num2", .Diasdeaguinaldo, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("num3", .Diasvacaciones, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("num4", .Porcentajeprima, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("num5", .Pextras, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("num6", .Pextrasdias, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("num7", .Factor, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("num8", .Cuotafija, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("variable", .Variable, ModEnums.FieldType.Numérico))
                            DetailFields.Add(New CLS_FieldValues("Importe_Anual", .Importe_Anual, ModEnums.FieldType.Numérico))
                        End With
                        DetailFieldsList.Add(DetailFields)
                    Next


                    ' Header and details go in a single InsertinBook call keyed by BookName; the
                    ' table-name constants are not used here.
                    Dim Id As Integer = Functions.InsertinBook(BookName, HeaderFields, DetailFieldsList,
                                                               SystemConnectionString)
                    Return Id
                Else
                    'No hay un parámetro 
                    Throw New Exception("No recibí el parámetro de .")
                End If
            Catch ex As Exception
                Dim errMsg As String = String.Format("CLS_TiposintegracionDAL.Insert: {0}", ex.Message)
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

        ''' <summary>
        ''' Packs fields exactly as Insert does; the record to change is identified by the entity's
        ''' own Id, and the Integer from UpdateinBook is returned unchanged.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_TiposintegracionInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then

                    With EntityObject
                        ' Id is captured before packing and passed separately to UpdateinBook,
                        ' while num_doc is also sent among the header fields.
                        Dim Id As Integer = .Id
                        Dim HeaderFields = New List(Of CLS_FieldValues)
                        ' This inner With targets the same object as the outer one, so .Id and the
                        ' other members read from EntityObject in both.
                        With EntityObject
                            HeaderFields.Add(New CLS_FieldValues("num_doc", .Id))
                            HeaderFields.Add(New CLS_FieldValues("txt4", .Descripción))
                            HeaderFields.Add(New CLS_FieldValues("cve6", .Clave))
                            HeaderFields.Add(New CLS_FieldValues("cve7", .Tipo))
                            HeaderFields.Add(New CLS_FieldValues("num1", .CuotaFija))
                            HeaderFields.Add(New CLS_FieldValues("clave_empresa", .claveempresa))
                            HeaderFields.Add(New CLS_FieldValues("refunica", .refunica))
                            HeaderFields.Add(New CLS_FieldValues("INTEGRA", .INTEGRA))
                        End With

                        Dim DetailFieldsList = New List(Of List(Of CLS_FieldValues))
                        For Each Detail In EntityObject.Detalle
                            Dim DetailFields = New List(Of CLS_FieldValues)
                            With Detail
                                DetailFields.Add(New CLS_FieldValues("cve9", .Antiguedad))
                                DetailFields.Add(New CLS_FieldValues("num2", .Diasdeaguinaldo, ModEnums.FieldType.Numérico))
                                DetailFields.Add(New CLS_FieldValues("num3", .Diasvacaciones, ModEnums.FieldType.Numérico))
                                DetailFields.Add(
                                    New CLS_FieldValues("num4", .Porcentajeprima, ModEnums.FieldType.Numérico))
                                DetailFields.Add(New CLS_FieldValues("num5", .Pextras, ModEnums.FieldType.Numérico))
                                DetailFields.Add(New CLS_FieldValues("num6", .Pextrasdias, ModEnums.FieldType.Numérico))
                                DetailFields.Add(New CLS_FieldValues("num7", .Factor, ModEnums.FieldType.Numérico))
                                DetailFields.Add(New CLS_FieldValues("num8", .Cuotafija, ModEnums.FieldType.Numérico))
                                DetailFields.Add(New CLS_FieldValues("variable", .Variable, ModEnums.FieldType.Numérico))
                                DetailFields.Add(
                                    New CLS_FieldValues("Importe_Anual", .Importe_Anual, ModEnums.FieldType.Numérico))
                            End With
                            DetailFieldsList.Add(DetailFields)
                        Next

                        ' The full detail list built from Detalle is passed along with the header
                        ' and the captured Id.
                        Dim nRes As Integer = UpdateinBook(BookName, HeaderFields, DetailFieldsList, Id,
                                                           SystemConnectionString)
                        Return nRes

                    End With

                Else
                    'No hay un parámetro 
                    Throw New Exception("No recibí el parámetro de Tipos De Integracion.")
                End If
            Catch ex As Exception
                ' A Nothing argument also ends up here, producing "CLS_TiposintegracionDAL.Update:
                ' No recibí el parámetro de Tipos De Integracion.".
                Dim errMsg As String = String.Format("CLS_TiposintegracionDAL.Update: {0}", ex.Message)
                Console.WriteLine(errMsg)
                Throw New Exception(errMsg)
            End Try
        End Function

    End Class

End Namespace
