' Reads, inserts and updates contract catalog records kept in the eBOOK book named by BookName.
' GetEntityObject resolves the book's header table at run time, selects the row whose num_doc
' equals the id, and maps its columns onto a CLS_CatalogoContratosInfo. Insert and Update send the
' same ten column, value and field-type entries to the eBOOK InsertinBook and UpdateinBook
' functions, and Update also passes the entity's Id. On failure, each method writes the error to
' the console and throws a new exception tagged with the class and method name.
Imports LORVAVEX
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer

    Public Class CLS_CatalogoContratosDAL

        ''' <summary>
        ''' BookName is the key that all three methods pass to the eBOOK functions, so changing it
        ''' points reads and writes at a different book.
        ''' </summary>
        Public Const BookName As String = "Catalogo Contratos"
        Public Const SubSetName As String = "SubSet-Catalogo Contratos"
        ''' <summary>
        ''' GetEntityObject does not read this constant. It declares a local variable of the same
        ''' name, resolved from BookName, which hides the constant inside that method.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC23"
        Public Const DetailTableName As String = "dbDET23"

        Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_CatalogoContratosInfo
            Try
                ' The table name comes from the eBOOK lookup for BookName rather than from the
                ' constant above. The query therefore follows whatever header table the book is
                ' configured with.
                Dim HeaderTableName As String = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
                ' Id is an Integer, so formatting cannot add quotes to the statement. For example,
                ' Id 7 and a header table T give "Select * from T where num_doc = 7".
                Dim Query As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
                Dim DT As DataTable = SqlHelper.ExecuteDatatable(Query, [GLOBAL].CONFIG.SystemConnectionString)
                ' If DT is Nothing or has no rows, this freshly created object is returned with
                ' its default values. The caller gets no Nothing and no exception for a missing
                ' record.
                Dim Output As New EntityObjects.CLS_CatalogoContratosInfo

                If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
                    ' Only the first row is mapped. IIf evaluates both branches, which does no
                    ' harm here because both read the same cell. Text columns holding DBNull
                    ' become "", and the integer columns Categoria and Informacion become 0.
                    Output.Id = CInt(IIf(IsDBNull(DT.Rows(0)("Num_Doc")), "", DT.Rows(0)("Num_Doc")))
                    Output.Descripcion = CStr(IIf(IsDBNull(DT.Rows(0)("txt29")), "", DT.Rows(0)("txt29")))
                    Output.Archivo = CStr(IIf(IsDBNull(DT.Rows(0)("txt30")), "", DT.Rows(0)("txt30")))
                    Output.Clave = CStr(IIf(IsDBNull(DT.Rows(0)("cve40")), "", DT.Rows(0)("cve40")))
                    Output.Categoria = CInt(IIf(IsDBNull(DT.Rows(0)("Categoria")), 0, DT.Rows(0)("Categoria")))
                    Output.Testigo1 = CStr(IIf(IsDBNull(DT.Rows(0)("Testigo1")), "", DT.Rows(0)("Testigo1")))
                    Output.Direccion1 = CStr(IIf(IsDBNull(DT.Rows(0)("Direccion1")), "", DT.Rows(0)("Direccion1")))
                    Output.Testigo2 = CStr(IIf(IsDBNull(DT.Rows(0)("Testigo2")), "", DT.Rows(0)("Testigo2")))
                    Output.Direccion2 = CStr(IIf(IsDBNull(DT.Rows(0)("Direccion2")), "", DT.Rows(0)("Direccion2")))
                    Output.Informacion = CInt(IIf(IsDBNull(DT.Rows(0)("Informacion")), 0, DT.Rows(0)("Informacion")))
                    Output.Contrato_Sat = CStr(IIf(IsDBNull(DT.Rows(0)("Contrato_Sat")), "", DT.Rows(0)("Contrato_Sat")))
                End If

                Return Output
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoContratosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Insert(EntityObject As EntityObjects.CLS_CatalogoContratosInfo) As Integer
            Try
                ' A Nothing argument throws inside the Try, so the catch below rewraps it. The
                ' caller then sees "CLS_CatalogoContratosDAL.Insert: No recibí el parámetro de
                ' CatalogoContratos.".
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        ' Each entry pairs a column name with its value as a string and an eBOOK
                        ' field type. Categoria and Informacion go through CStr and are tagged
                        ' ftCombobox, cve40 is tagged ftFindValue, and the remaining fields are
                        ' tagged ftString. The column names match those that GetEntityObject
                        ' reads, so a written record maps back onto the same properties.
                        Dim FieldValuesList As New List(Of CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues)

                        With EntityObject
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt29", .Descripcion, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt30", .Archivo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve40", .Clave, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftFindValue))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Categoria", CStr(.Categoria), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCombobox))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo1", .Testigo1, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion1", .Direccion1, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo2", .Testigo2, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion2", .Direccion2, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Informacion", CStr(.Informacion), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCombobox))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Contrato_Sat", .Contrato_Sat, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                        End With

                        ' The Integer returned by InsertinBook is passed straight back to the
                        ' caller. Id is not in the field list, so an insert never takes the record
                        ' number from the entity.
                        Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldValuesList, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de CatalogoContratos.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoContratosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Update(EntityObject As EntityObjects.CLS_CatalogoContratosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim FieldValuesList As New List(Of CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues)

                        With EntityObject
                            ' This list must stay identical to the one in Insert. A column added
                            ' to only one of them, or left out of GetEntityObject's mapping, would
                            ' not round-trip.
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt29", .Descripcion, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt30", .Archivo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve40", .Clave, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftFindValue))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Categoria", CStr(.Categoria), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCombobox))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo1", .Testigo1, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion1", .Direccion1, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Testigo2", .Testigo2, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Direccion2", .Direccion2, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Informacion", CStr(.Informacion), CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftCombobox))
                            FieldValuesList.Add(New CONSOFT.CoreFoundation.Common.DataLayer.CLS_FieldValues("Contrato_Sat", .Contrato_Sat, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.ftString))
                        End With

                        ' Here .Id refers to EntityObject through the outer With block. It
                        ' identifies which record UpdateinBook changes, and it is the same value
                        ' that GetEntityObject reads from Num_Doc.
                        Return CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldValuesList, Nothing, .Id, [GLOBAL].CONFIG.SystemConnectionString)
                    End With
                Else
                    ' As in Insert, this exception is caught below and reaches the caller prefixed
                    ' with "CLS_CatalogoContratosDAL.Update: ".
                    Throw New Exception("No recibí el parámetro de CatalogoContratos.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CatalogoContratosDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function
    End Class

End Namespace
