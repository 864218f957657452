' Reads and writes one record of the book named by BookName. The record is a header row plus any
' number of detail rows, and each detail row maps to a CLS_FamiliaresTrabDETInfo with four values.
' GetEntityObject looks up the physical header and detail table names through Functions. It then
' fills one CLS_FamiliaresTrabInfo from the header row whose num_doc equals the Id, and appends
' one detail object for each matching detail row. Insert and Update turn the same object back into
' CLS_FieldValues lists and hand them to Functions for the write. On failure, each of the three
' methods prints the error and rethrows a new Exception that carries only the message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

    Public Class CLS_FamiliaresTrabDAL
        ''' <summary>
        ''' BookName is the key passed to every Functions call in this class. The physical table
        ''' names are resolved from it at run time rather than taken from the HeaderTableName and
        ''' DetailTableName constants.
        ''' </summary>
        Public Const BookName As String = "Familiares Trab"
        Public Const SubSetName As String = "SubSet-Familiares Trab"
        Public Const HeaderTableName As String = "dbENC156"
        Public Const DetailTableName As String = "dbDET156"

        ''' <summary>
        ''' A new object is returned even when no header row matches, with its properties left at
        ''' the defaults its constructor gives, so a missing Id raises no exception.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Int32) As CLS_FamiliaresTrabInfo
            Try
                Dim cHeader As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim cDetail As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                Dim dt As DataTable
                dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", cHeader, Id),
                                                CONFIG.SystemConnectionString)
                Dim Item As New CLS_FamiliaresTrabInfo()
                ' Only the first returned row is read, because num_doc is expected to identify a
                ' single header.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' IIf evaluates both arguments before choosing, so the DBNull test only
                    ' selects which value is assigned, and a null column yields an empty string.
                    Item.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    Item.Descripcion0 = IIf(IsDBNull(dt.Rows(0)("cve199")), "", dt.Rows(0)("cve199"))
                End If
                ' The extra num_doc>0 condition means an Id of zero or below never returns detail
                ' rows. For example, Id = 0 leaves Detalle empty.
                dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", cDetail, Id),
                                                CONFIG.SystemConnectionString)
                Dim OldDetail As New List(Of CLS_FamiliaresTrabDETInfo)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Detail objects are appended in the order the query returns rows, and no
                    ' ORDER BY is given.
                    For Each dr As DataRow In dt.Rows
                        Dim detail As CLS_FamiliaresTrabDETInfo = New CLS_FamiliaresTrabDETInfo()

                        detail.Nombre = IIf(IsDBNull(dr("txt364")), "", dr("txt364"))
                        detail.Parentesco = IIf(IsDBNull(dr("txt365")), "", dr("txt365"))
                        detail.Sexo = IIf(IsDBNull(dr("txt366")), "", dr("txt366"))
                        ' A null birth date becomes Nothing rather than an empty string, unlike
                        ' the three text columns.
                        detail.FechaNacimiento = IIf(IsDBNull(dr("fha367")), Nothing, dr("fha367"))

                        Item.Detalle.Add(detail)
                    Next
                End If
                Return Item
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FamiliaresTrabDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns whatever Int32 Functions.InsertinBook produces for the written document.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_FamiliaresTrabInfo) As Int32
            Try
                If EntityObject IsNot Nothing Then
                    Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The header carries a single field, cve199, flagged as numeric, and Id is
                        ' not part of it.
                        header.Add(New CLS_FieldValues("cve199", .Descripcion0, ModEnums.FieldType.FieldTypeNumeric))
                    End With
                    ' Each inner list is one detail row whose four columns follow the order
                    ' GetEntityObject reads them in. An empty Detalle gives an empty outer list,
                    ' not Nothing.
                    Dim detail As New List(Of List(Of CLS_FieldValues))
                    For Each o As CLS_FamiliaresTrabDETInfo In EntityObject.Detalle
                        Dim rows As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                        With o
                            rows.Add(New CLS_FieldValues("txt364", .Nombre, ModEnums.FieldType.FieldTypeString))
                            rows.Add(New CLS_FieldValues("txt365", .Parentesco, ModEnums.FieldType.FieldTypeString))
                            rows.Add(New CLS_FieldValues("txt366", .Sexo, ModEnums.FieldType.FieldTypeString))
                            rows.Add(New CLS_FieldValues("fha367", .FechaNacimiento, ModEnums.FieldType.FieldTypeDateTime))
                        End With
                        detail.Add(rows)
                    Next
                    Return Functions.InsertinBook(BookName, header, detail, CONFIG.SystemConnectionString)
                Else
                    ' A Nothing argument becomes an exception here that the Catch below rewraps
                    ' with the method name.
                    Throw New Exception("No recibí un parámetro valido para FamiliaresTrab.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FamiliaresTrabDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the full header and detail set from the object and passes EntityObject.Id so
        ''' Functions.UpdateinBook knows which document to change.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_FamiliaresTrabInfo) As Int32
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim header = New List(Of CLS_FieldValues)
                        header.Add(New CLS_FieldValues("cve199", .Descripcion0, ModEnums.FieldType.FieldTypeNumeric))

                        Dim rows As List(Of CLS_FieldValues)
                        Dim detail = New List(Of List(Of CLS_FieldValues))

                        For Each o As CLS_FamiliaresTrabDETInfo In EntityObject.Detalle
                            rows = New List(Of CLS_FieldValues)
                            With o
                                rows.Add(New CLS_FieldValues("txt364", .Nombre, ModEnums.FieldType.FieldTypeString))
                                rows.Add(New CLS_FieldValues("txt365", .Parentesco, ModEnums.FieldType.FieldTypeString))
                                rows.Add(New CLS_FieldValues("txt366", .Sexo, ModEnums.FieldType.FieldTypeString))
                                rows.Add(New CLS_FieldValues("fha367", .FechaNacimiento, ModEnums.FieldType.FieldTypeDateTime))
                            End With
                            detail.Add(rows)
                        Next

                        ' Returning inside the With block leaves both the block and the Try, with
                        ' the result reported by Functions.UpdateinBook.
                        Return Functions.UpdateinBook(BookName, header, detail, EntityObject.Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para FamiliaresTrab.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FamiliaresTrabDAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class
End Namespace
