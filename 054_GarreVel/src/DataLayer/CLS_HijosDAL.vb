' Loads, inserts and updates a Hijos record stored as one header row with a name field, plus
' detail rows that each hold a child's name, age and birth date. Reading looks up the header and
' detail table names for the book at run time. It then fills a CLS_HijosInfo from the header row
' and appends one CLS_HijosDETInfo per detail row. Writing works the other way: the entity is
' flattened into field/value lists, one for the header and one per detail row, and passed to the
' book functions under BookName. Each method logs a failure to the console and rethrows it with
' the class and method name prepended.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_HijosDAL
    ''' <summary>
    ''' Key passed to the book functions to resolve this record's tables and to insert or update it.
    ''' </summary>
    Public Const BookName As String = "Hijos"
    Public Const SubSetName As String = "SubSet-Hijos"
    Public Const HeaderTableName As String = "dbENC184"
    Public Const DetailTableName As String = "dbDET184"

    Public Function GetEntityObject(Id As Integer) As CLS_HijosInfo
        Try
            ' Both queries use the table names returned by the book lookup for BookName, not
            ' HeaderTableName or DetailTableName.
            Dim headerTable As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim detailTable As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}",
                                                                           headerTable, Id), CONFIG.SystemConnectionString)
            Dim Result As New CLS_HijosInfo
            ' With no matching header row, Result keeps its default Id and Nombre, and the detail
            ' query still runs.
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    Result.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                    Result.Nombre = IIf(IsDBNull(dt.Rows(0).Item("txt465")), "", dt.Rows(0).Item("txt465"))
                End If
            End If

            ' The num_doc>0 condition keeps out rows numbered 0 or below, even when Id itself is
            ' such a value.
            dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})",
                                                          detailTable, Id), CONFIG.SystemConnectionString)
            Dim Detalle As New List(Of CLS_HijosDETInfo)
            Dim objDet As CLS_HijosDETInfo
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    For Each Modalidad As DataRow In dt.Rows
                        objDet = New CLS_HijosDETInfo
                        ' Null columns fall back to 0 for name and age, and to Nothing for the
                        ' birth date.
                        objDet.Nombre = IIf(IsDBNull(Modalidad("txt466")), 0, Modalidad("txt466"))
                        objDet.Edad = IIf(IsDBNull(Modalidad("num247")), 0, Modalidad("num247"))
                        objDet.FechaNacimiento = IIf(IsDBNull(Modalidad("fha467")), Nothing, Modalidad("fha467"))

                        ' Detail rows are appended to the list already held by Result, in the
                        ' order the query returns them.
                        Result.Detalle.Add(objDet)
                    Next
                End If
            End If

            Return Result
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_HijosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Insert(EntityObject As CLS_HijosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim values As New List(Of CLS_FieldValues)
                With EntityObject
                    ' Only txt465 (Nombre) is written to the header, and the header Id is not
                    ' sent.
                    values.Add(New CLS_FieldValues("txt465", .Nombre))
                End With

                Dim Detvalues As New List(Of List(Of CLS_FieldValues))
                Dim det As List(Of CLS_FieldValues)
                For Each _detalle As CLS_HijosDETInfo In EntityObject.Detalle
                    det = New List(Of CLS_FieldValues)
                    With _detalle
                        det.Add(New CLS_FieldValues("txt466", .Nombre))
                        ' Edad and FechaNacimiento are tagged with their field types, while Nombre
                        ' uses the two-argument constructor.
                        det.Add(New CLS_FieldValues("num247", .Edad, ModEnums.FieldType.Numeric))
                        det.Add(New CLS_FieldValues("fha467", .FechaNacimiento, ModEnums.FieldType.DateTime))
                    End With
                    Detvalues.Add(det)
                Next

                Return Functions.InsertinBook(BookName, values, Detvalues, CONFIG.SystemConnectionString)
            Else
                ' A Nothing entity lands in the Catch below, so the caller sees
                ' "CLS_HijosDAL.Insert: " followed by this text.
                Throw New Exception("No recibí un parámetro valido para Hijos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_HijosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Update(EntityObject As CLS_HijosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim values As New List(Of CLS_FieldValues)
                    values.Add(New CLS_FieldValues("txt465", .Nombre))

                    Dim Detvalues As New List(Of List(Of CLS_FieldValues))
                    Dim det As List(Of CLS_FieldValues)
                    For Each _detalle As CLS_HijosDETInfo In EntityObject.Detalle
                        det = New List(Of CLS_FieldValues)
                        With _detalle
                            det.Add(New CLS_FieldValues("txt466", .Nombre))
                            det.Add(New CLS_FieldValues("num247", .Edad, ModEnums.FieldType.Numeric))
                            det.Add(New CLS_FieldValues("fha467", .FechaNacimiento, ModEnums.FieldType.DateTime))
                        End With
                        Detvalues.Add(det)
                    Next

                    ' Uses the same field mapping as Insert, plus the entity's Id to select the
                    ' record, and sends the full list of detail rows.
                    Return Functions.UpdateinBook(BookName, values, Detvalues, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para Hijos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_HijosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function
End Class
End Namespace
