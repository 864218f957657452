' Loads and saves one record of the "recursos necesarios 2" book: a header row with a costs text
' and four numeric fields, and detail rows each with a name, a note and two numbers.
' GetEntityObject looks up the real table names, reads the header row and all detail rows for a
' document number, and fills one CLS_RecursosNecesarios2Info. Insert and Update turn that object
' into a header field list and one field list per detail row for the eBook insert and update
' helpers. The column names used when reading match those used when writing, so a column renamed
' in one method must be renamed in all three.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.DataAccess.ConstantesBD
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects


Namespace DataLayer

    Public Class CLS_RecursosNecesarios2DAL

        ''' <summary>
        ''' BookName keys the table-name lookups and the insert and update calls. The header and
        ''' detail constants below are not read by the methods in this class, because
        ''' GetEntityObject declares locals with the same names.
        ''' </summary>
        Public Const BookName As String = "recursos necesarios 2"
        Public Const SubSetName As String = "SubSet-recursos necesarios 2"
        Public Const HeaderTableName As String = "dbENC34"
        Public Const DetailTableName As String = "dbDET34"

#Region "Metodos Generador"

        ''' <summary>
        ''' If no header row has this num_doc, the returned object keeps default header values but
        ''' still receives any detail rows found for Id.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_RecursosNecesarios2Info

            Try
                Dim strSQL As String
                Dim DT As DataTable
                Dim HeaderInfo As CLS_RecursosNecesarios2Info
                Dim DetalleInfo As CLS_RecursosNecesarios2DETInfo

                Dim HeaderTableName As String
                Dim DetailTableName As String

                HeaderTableName = eBook.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                DetailTableName = eBook.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                strSQL = "Select * from " & HeaderTableName & " where num_doc = " & Id
                DT = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

                HeaderInfo = New CLS_RecursosNecesarios2Info
                If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                    ' Header columns map txt439 to Costos, and num227 to num230 to Instructor,
                    ' Recursos, Total and PorPersona; Insert and Update write them back with the
                    ' same pairing.
                    HeaderInfo.Id = IIf(IsDBNull(DT.Rows(0)("num_doc")), "", DT.Rows(0)("num_doc"))
                    HeaderInfo.Costos = IIf(IsDBNull(DT.Rows(0)("txt439")), "", DT.Rows(0)("txt439"))
                    HeaderInfo.Instructor = IIf(IsDBNull(DT.Rows(0)("num227")), "", DT.Rows(0)("num227"))
                    HeaderInfo.Recursos = IIf(IsDBNull(DT.Rows(0)("num228")), "", DT.Rows(0)("num228"))
                    HeaderInfo.Total = IIf(IsDBNull(DT.Rows(0)("num229")), "", DT.Rows(0)("num229"))
                    HeaderInfo.PorPersona = IIf(IsDBNull(DT.Rows(0)("num230")), "", DT.Rows(0)("num230"))
                End If

                ' The num_doc>0 guard means an Id of 0 or below returns no detail rows; for Id 12
                ' the filter reads (num_doc>0)and(num_doc=12).
                strSQL = "select * from " & DetailTableName & " where (num_doc>0)and(num_doc=" & Id & ")"
                DT = SqlHelper.ExecuteDatatable(strSQL, CONFIG.SystemConnectionString)

                Dim Detalle As New List(Of CLS_RecursosNecesarios2DETInfo)

                If Not DT Is Nothing AndAlso DT.Rows.Count > 0 Then
                    For Each DR As DataRow In DT.Rows
                        DetalleInfo = New CLS_RecursosNecesarios2DETInfo
                        ' Every null detail column, text or numeric, is replaced by 0 here. The
                        ' detail column num229 has the same name as the header column that fills
                        ' Total, but this one is read from the detail table.
                        DetalleInfo.Nombre = IIf(IsDBNull(DR("txt43")), 0, DR("txt43"))
                        DetalleInfo.Nota = IIf(IsDBNull(DR("txt441")), 0, DR("txt441"))
                        DetalleInfo.num229 = IIf(IsDBNull(DR("num229")), 0, DR("num229"))
                        DetalleInfo.Costo = IIf(IsDBNull(DR("num232")), 0, DR("num232"))
                        HeaderInfo.Detalle.Add(DetalleInfo)
                    Next
                End If

                Return HeaderInfo

            Catch ex As Exception
                ' Same handling as the other methods: the message goes to the console and into a
                ' new Exception, which does not keep the original exception type or stack.
                Dim msg As String
                msg = $"CLS_RecursosNecesarios2DAL.GetEntityObject: {ex.Message}"
                System.Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

#End Region

#Region "Metodos Catalogo"

        ''' <summary>
        ''' The header text txt439 is passed without a field type, while the four num columns are
        ''' tagged as number; in each detail list only num229 and num232 carry a type. With three
        ''' detail items, InsertinBook receives five header entries and three inner lists of four
        ''' entries each.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_RecursosNecesarios2Info) As Integer
            Try
                If Not EntityObject Is Nothing Then

                    Dim fieldValues As New List(Of CLS_FieldValues)
                    Dim fieldValuesDet As List(Of CLS_FieldValues)
                    Dim list As New List(Of List(Of CLS_FieldValues))

                    With EntityObject
                        fieldValues.Add(New CLS_FieldValues("txt439", .Costos))
                        fieldValues.Add(New CLS_FieldValues("num227", .Instructor, eBOOK.DataLayer.ModEnums.FieldType.number))
                        fieldValues.Add(New CLS_FieldValues("num228", .Recursos, eBOOK.DataLayer.ModEnums.FieldType.number))
                        fieldValues.Add(New CLS_FieldValues("num229", .Total, eBOOK.DataLayer.ModEnums.FieldType.number))
                        fieldValues.Add(New CLS_FieldValues("num230", .PorPersona, eBOOK.DataLayer.ModEnums.FieldType.number))
                    End With

                    list = New List(Of List(Of CLS_FieldValues))


                    For Each det As CLS_RecursosNecesarios2DETInfo In EntityObject.Detalle

                        fieldValuesDet = New List(Of CLS_FieldValues)

                        With det
                            fieldValuesDet.Add(New CLS_FieldValues("txt43", .Nombre))
                            fieldValuesDet.Add(New CLS_FieldValues("txt441", .Nota))
                            fieldValuesDet.Add(New CLS_FieldValues("num229", .num229, eBOOK.DataLayer.ModEnums.FieldType.number))
                            fieldValuesDet.Add(New CLS_FieldValues("num232", .Costo, eBOOK.DataLayer.ModEnums.FieldType.number))
                        End With

                        list.Add(fieldValuesDet)
                    Next

                    Return eBook.DataLayer.Functions.InsertinBook(BookName, fieldValues, list, CONFIG.SystemConnectionString)

                Else
                    ' A Nothing argument is thrown here and then rewrapped by the catch below with
                    ' the method prefix.
                    Throw New Exception("No recibí el parámetro de Cursos Capacitacion 2.")
                End If

            Catch ex As Exception
                Dim msg As String
                msg = $"CLS_RecursosNecesarios2DAL.Insert: {ex.Message}"
                System.Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Mirrors Insert field for field, then passes the object's Id so UpdateinBook knows which
        ''' document to update. Because both lists match Insert, records saved here can be read back
        ''' by GetEntityObject.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_RecursosNecesarios2Info) As Integer

            Try

                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim fieldValues As New List(Of CLS_FieldValues)
                        Dim fieldValuesDet As List(Of CLS_FieldValues)
                        Dim list As New List(Of List(Of CLS_FieldValues))
                        fieldValues.Add(New CLS_FieldValues("txt439", .Costos))
                        fieldValues.Add(New CLS_FieldValues("num227", .Instructor, eBOOK.DataLayer.ModEnums.FieldType.number))
                        fieldValues.Add(New CLS_FieldValues("num228", .Recursos, eBOOK.DataLayer.ModEnums.FieldType.number))
                        fieldValues.Add(New CLS_FieldValues("num229", .Total, eBOOK.DataLayer.ModEnums.FieldType.number))
                        fieldValues.Add(New CLS_FieldValues("num230", .PorPersona, eBOOK.DataLayer.ModEnums.FieldType.number))

                        list = New List(Of List(Of CLS_FieldValues))

                        For Each det As CLS_RecursosNecesarios2DETInfo In EntityObject.Detalle

                            fieldValuesDet = New List(Of CLS_FieldValues)

                            With det
                                fieldValuesDet.Add(New CLS_FieldValues("txt43", .Nombre))
                                fieldValuesDet.Add(New CLS_FieldValues("txt441", .Nota))
                                fieldValuesDet.Add(New CLS_FieldValues("num229", .num229, eBOOK.DataLayer.ModEnums.FieldType.number))
                                fieldValuesDet.Add(New CLS_FieldValues("num232", .Costo, eBOOK.DataLayer.ModEnums.FieldType.number))
                            End With

                            list.Add(fieldValuesDet)
                        Next

                        ' .Id comes from the enclosing With block, that is EntityObject.Id; the
                        ' result of UpdateinBook is returned as is.
                        Return eBook.DataLayer.Functions.UpdateinBook(BookName, fieldValues, list, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí el parámetro de Recursos Necesarios 2.")
                End If

            Catch ex As Exception
                Dim msg As String
                msg = $"CLS_RecursosNecesarios2DAL.Update: {ex.Message}"
                System.Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

#End Region


    End Class


End Namespace
