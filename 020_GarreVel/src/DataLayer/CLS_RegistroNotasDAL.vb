' Reads and writes "Registro de Notas" records, each made of a header row and a list of detail
' rows. Table names are looked up at runtime from BookName through the eBOOK Functions helpers,
' using CONFIG.SystemConnectionString. GetEntityObject loads the header by its document number and
' then loads all matching detail rows into the entity's Detalle list. Insert and Update turn an
' entity into field/value lists: one list for the header, and one inner list per detail item. They
' pass these to the book helpers and return the helper's Integer result. Every method wraps a
' failure in a new Exception whose message is prefixed with the class and method name, and writes
' that message to the console.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess

Namespace DataLayer
    Public Class CLS_RegistroNotasDAL

        ''' <summary>
        ''' BookName is the key used both to resolve the physical table names and to tell
        ''' InsertinBook/UpdateinBook which book to write.
        ''' </summary>
        Public Const BookName = "Registro de Notas"
        Public Const SubSetName = "SubSet-Registro de Notas"
        Public Const HeaderTableName = "dbENC79"
        Public Const DetailTableName = "dbDET79"

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_RegistroNotasInfo
            Try
                Dim HeaderBook = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim DetailBook = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                ' Id is an Integer, so it is formatted straight into the SQL text as a number.
                Dim strSQL As String = String.Format("Select * from {0} where num_doc = {1}", HeaderBook, Id)
                Dim dTbl As DataTable = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

                Dim Info As New CLS_RegistroNotasInfo
                ' When no header row matches, Info is returned with its default Id and
                ' Descripcion, and detail rows are still loaded.
                If Not IsNothing(dTbl) Then
                    If dTbl.Rows.Count > 0 Then
                        ' Only the first header row is read, and a DBNull column becomes an empty
                        ' string before it is assigned.
                        Info.Id = IIf(IsDBNull(dTbl.Rows(0)("Num_Doc")) = True, "", dTbl.Rows(0)("Num_Doc"))
                        Info.Descripcion = IIf(IsDBNull(dTbl.Rows(0)("txt158")) = True, "", dTbl.Rows(0)("txt158"))
                    End If
                End If

                ' The num_doc>0 condition means an Id of 0 or below yields no detail rows. For
                ' example, Id = 0 returns an empty Detalle even if a header row with num_doc 0
                ' exists.
                strSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailBook, Id)
                dTbl = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

                Dim DetailList As New List(Of CLS_RegistroNotasDETInfo)
                If Not IsNothing(dTbl) Then
                    If dTbl.Rows.Count > 0 Then
                        For Each dRow As DataRow In dTbl.Rows
                            Dim DetailInfo As New CLS_RegistroNotasDETInfo
                            ' Unlike the header, a DBNull detail column is replaced with 0 rather
                            ' than an empty string.
                            DetailInfo.FechaRegistro = IIf(IsDBNull(dRow("fha159")), 0, dRow("fha159"))
                            DetailInfo.Detalle = IIf(IsDBNull(dRow("txt160")), 0, dRow("txt160"))
                            ' Detail items are appended to Info.Detalle in the order the query
                            ' returned them.
                            Info.Detalle.Add(DetailInfo)
                        Next
                    End If
                End If

                Return Info

            Catch ex As Exception
                ' A caller sees a message such as "CLS_RegistroNotasDAL.GetEntityObject: <original
                ' message>".
                Dim strError = String.Format("CLS_RegistroNotasDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As CLS_RegistroNotasInfo) As Integer
            Try

                If Not IsNothing(EntityObject) Then

                    With EntityObject


                        Dim FieldValues As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' The header carries only the txt158 description. No document number
                            ' is sent; that is left to InsertinBook.
                            FieldValues.Add(New CLS_FieldValues("txt158", .Descripcion))
                        End With

                        Dim DetailsFieldValues As New List(Of List(Of CLS_FieldValues))
                        ' Each detail item becomes its own inner field list in Detalle order. An
                        ' empty Detalle produces an empty outer list.
                        For Each listItem In EntityObject.Detalle
                            Dim ItemFieldValue As New List(Of CLS_FieldValues)
                            With listItem
                                ' The date column is tagged DatesField, while txt160 uses the
                                ' constructor without a type.
                                ItemFieldValue.Add(New CLS_FieldValues("fha159", .FechaRegistro, ModEnums.FieldType.DatesField))
                                ItemFieldValue.Add(New CLS_FieldValues("txt160", .Detalle))
                            End With
                            DetailsFieldValues.Add(ItemFieldValue)
                        Next

                        Return Functions.InsertinBook(BookName, FieldValues, DetailsFieldValues, CONFIG.SystemConnectionString)

                    End With

                Else
                    ' This exception is caught by the Catch below and rethrown, so its message
                    ' gains the "CLS_RegistroNotasDAL.Insert:" prefix.
                    Throw New Exception("No recibí un parámetro valido para RegistroNotas.")
                End If

            Catch ex As Exception
                Dim strError = String.Format("CLS_RegistroNotasDAL.Insert: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function

        Public Function Update(ByVal EntityObject As CLS_RegistroNotasInfo) As Integer
            Try

                If Not IsNothing(EntityObject) Then

                    With EntityObject


                        Dim FieldValues As New List(Of CLS_FieldValues)
                        With EntityObject
                            FieldValues.Add(New CLS_FieldValues("txt158", .Descripcion))
                        End With

                        Dim DetailsFieldValues As New List(Of List(Of CLS_FieldValues))
                        For Each listItem In EntityObject.Detalle
                            Dim ItemFieldValue As New List(Of CLS_FieldValues)
                            With listItem
                                ItemFieldValue.Add(New CLS_FieldValues("fha159", .FechaRegistro, ModEnums.FieldType.DatesField))
                                ItemFieldValue.Add(New CLS_FieldValues("txt160", .Detalle))
                            End With
                            DetailsFieldValues.Add(ItemFieldValue)
                        Next

                        ' The field lists are built the same way as in Insert. .Id selects which
                        ' stored record UpdateinBook changes.
                        Return Functions.UpdateinBook(BookName, FieldValues, DetailsFieldValues, .Id, CONFIG.SystemConnectionString)

                    End With

                Else
                    Throw New Exception("No recibí un parámetro valido para RegistroNotas.")
                End If

            Catch ex As Exception
                Dim strError = String.Format("CLS_RegistroNotasDAL.Update: {0}", ex.Message)
                Console.WriteLine(strError)
                Throw New Exception(strError)
            End Try

        End Function


    End Class


End Namespace
