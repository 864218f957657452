' Reads and writes a worker's course record that is stored as one header row plus one detail row
' per course. GetEntityObject looks up the real header and detail table names from the book name,
' fills an info object from the header row whose num_doc equals the given Id, and then adds one
' detail item for each matching detail row. Insert and Update turn the info object into a list of
' column, value and type entries for the header, plus one such list for each detail item, and pass
' these with the book name to InsertinBook or UpdateinBook. The column names read in
' GetEntityObject and written by Insert and Update must stay the same on both sides. Every method
' writes any failure to the console and throws a new exception that carries only the prefixed
' message text.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports System.Collections.Generic

Namespace DataLayer
    Public Class CLS_KardexIndCursosDAL

#Region "Definicion de constantes"

        ''' <summary>
        ''' Key that every method below uses to find this book's tables and to insert or update
        ''' through the shared book helpers.
        ''' </summary>
        Public Const BookName As String = "Kardex Ind Cursos"
        Public Const SubSetName As String = "SubSet-Kardex Ind Cursos"
        Public Const HeaderTableName As String = "dbENC168"
        Public Const DetailTableName As String = "dbDET168"

#End Region

        Public Function GetEntityObject(ByVal Id As Integer) As CLS_KardexIndCursosInfo
            Try
                ' Table names are looked up from the book name on each call, so the physical names
                ' are not fixed in this class.
                Dim HeaderTable As String = GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim DetailTable As String = GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                ' Id is an Integer, so the formatted text holds only digits; for example, Id 15
                ' gives "Select * from <header table> where num_doc = 15".
                Dim dt As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id), CONFIG.SystemConnectionString)
                Dim retObject As New CLS_KardexIndCursosInfo
                ' When no header row matches, the object keeps its default header values, but the
                ' detail query below still runs.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only the first returned row is read, and a DBNull becomes "", which is then
                    ' converted to the property's type. IIf evaluates both arguments, so the
                    ' column is simply read twice.
                    retObject.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    retObject.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve218")), "", dt.Rows(0)("cve218"))
                    retObject.ApellidoPaterno = IIf(IsDBNull(dt.Rows(0)("txt405")), "", dt.Rows(0)("txt405"))
                    retObject.ApellidoMaterno = IIf(IsDBNull(dt.Rows(0)("txt406")), "", dt.Rows(0)("txt406"))
                    retObject.Nombre = IIf(IsDBNull(dt.Rows(0)("txt407")), "", dt.Rows(0)("txt407"))
                End If

                ' The num_doc>0 condition means an Id of zero or less never returns detail rows,
                ' even if such rows exist.
                dt = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id), CONFIG.SystemConnectionString)
                Dim DetailList As New List(Of CLS_KardexIndCursosDETInfo)
                Dim objDET As CLS_KardexIndCursosDETInfo
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each drDet As DataRow In dt.Rows
                        objDET = New CLS_KardexIndCursosDETInfo
                        ' Unlike the header, a null detail column becomes 0 and not "". For
                        ' example, a null txt409 sets Descripcion to 0 converted to that
                        ' property's type.
                        objDET.Estado = IIf(IsDBNull(drDet("txt408")), 0, drDet("txt408"))
                        objDET.ClaveCurso = IIf(IsDBNull(drDet("cve219")), 0, drDet("cve219"))
                        objDET.Descripcion = IIf(IsDBNull(drDet("txt409")), 0, drDet("txt409"))
                        objDET.Fecha1 = IIf(IsDBNull(drDet("fha410")), 0, drDet("fha410"))
                        objDET.Aprobado = IIf(IsDBNull(drDet("txt411")), 0, drDet("txt411"))
                        objDET.Calificacion = IIf(IsDBNull(drDet("num218")), 0, drDet("num218"))
                        objDET.Nota = IIf(IsDBNull(drDet("txt412")), 0, drDet("txt412"))

                        ' Items are added straight to retObject.Detalle, so this relies on a new
                        ' info object already creating that list.
                        retObject.Detalle.Add(objDET)
                    Next

                End If

                Return retObject
            Catch ex As Exception
                ' The method name in the prefix shows which call failed once the message reaches
                ' the caller.
                Dim Message As String = String.Format("CLS_KardexIndCursosDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try

        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns. The header list does not include num_doc or the
        ''' object's Id.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_KardexIndCursosInfo) As Integer
            Try
                ' A Nothing argument throws here. The Catch below then rewraps it, so the final
                ' message is "CLS_KardexIndCursosDAL.Insert: No recibí un parámetro valido para
                ' Kardex Ind Cursos."
                If EntityObject IsNot Nothing Then
                    Dim HeaderFields As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)

                    With EntityObject
                        ' Each entry holds a column name, its value, and a type tag that tells the
                        ' helper how to handle the value. These columns must match the ones
                        ' GetEntityObject reads.
                        HeaderFields.Add(New CLS_FieldValues("cve218", .ClaveTrabajador, FieldType.TypeInteger))
                        HeaderFields.Add(New CLS_FieldValues("txt405", .ApellidoPaterno, FieldType.TypeString))
                        HeaderFields.Add(New CLS_FieldValues("txt406", .ApellidoMaterno, FieldType.TypeString))
                        HeaderFields.Add(New CLS_FieldValues("txt407", .Nombre, FieldType.TypeString))
                    End With

                    Dim DetailList As List(Of List(Of CLS_FieldValues)) = New List(Of List(Of CLS_FieldValues))

                    ' An empty Detalle produces an empty DetailList, so only header fields are
                    ' passed to the helper.
                    For Each objDatos As CLS_KardexIndCursosDETInfo In EntityObject.Detalle
                        Dim objDato As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)

                        With objDatos
                            objDato.Add(New CLS_FieldValues("txt408", .Estado, FieldType.TypeString))
                            objDato.Add(New CLS_FieldValues("cve219", .ClaveCurso, FieldType.TypeInteger))
                            objDato.Add(New CLS_FieldValues("txt409", .Descripcion, FieldType.TypeString))
                            ' Fecha1 is sent with a date type tag, while the other detail columns
                            ' are sent as string, integer or number.
                            objDato.Add(New CLS_FieldValues("fha410", .Fecha1, FieldType.TypeDate))
                            objDato.Add(New CLS_FieldValues("txt411", .Aprobado, FieldType.TypeString))
                            objDato.Add(New CLS_FieldValues("num218", .Calificacion, FieldType.TypeNumber))
                            objDato.Add(New CLS_FieldValues("txt412", .Nota, FieldType.TypeString))
                        End With

                        DetailList.Add(objDato)
                    Next

                    Insert = InsertinBook(BookName, HeaderFields, DetailList, CONFIG.SystemConnectionString)

                Else
                    Throw New Exception("No recibí un parámetro valido para Kardex Ind Cursos.")
                End If
            Catch ex As Exception
                Dim Message As String = String.Format("CLS_KardexIndCursosDAL.Insert: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

        ''' <summary>
        ''' Builds exactly the same header and detail lists as Insert, and also passes .Id so that
        ''' UpdateinBook knows which record to change.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_KardexIndCursosInfo) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    With EntityObject
                        Dim HeaderFields As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)

                        HeaderFields.Add(New CLS_FieldValues("cve218", .ClaveTrabajador, FieldType.TypeInteger))
                        HeaderFields.Add(New CLS_FieldValues("txt405", .ApellidoPaterno, FieldType.TypeString))
                        HeaderFields.Add(New CLS_FieldValues("txt406", .ApellidoMaterno, FieldType.TypeString))
                        HeaderFields.Add(New CLS_FieldValues("txt407", .Nombre, FieldType.TypeString))

                        Dim DetailList As List(Of List(Of CLS_FieldValues)) = New List(Of List(Of CLS_FieldValues))

                        For Each objDatos As CLS_KardexIndCursosDETInfo In EntityObject.Detalle
                            Dim objDato As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)

                            With objDatos
                                objDato.Add(New CLS_FieldValues("txt408", .Estado, FieldType.TypeString))
                                objDato.Add(New CLS_FieldValues("cve219", .ClaveCurso, FieldType.TypeInteger))
                                objDato.Add(New CLS_FieldValues("txt409", .Descripcion, FieldType.TypeString))
                                objDato.Add(New CLS_FieldValues("fha410", .Fecha1, FieldType.TypeDate))
                                objDato.Add(New CLS_FieldValues("txt411", .Aprobado, FieldType.TypeString))
                                objDato.Add(New CLS_FieldValues("num218", .Calificacion, FieldType.TypeNumber))
                                objDato.Add(New CLS_FieldValues("txt412", .Nota, FieldType.TypeString))
                            End With

                            DetailList.Add(objDato)
                        Next

                        ' The record to update is chosen only by .Id, not by any value in the
                        ' header field list.
                        Update = UpdateinBook(BookName, HeaderFields, DetailList, .Id, CONFIG.SystemConnectionString)

                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para Kardex Ind Cursos.")
                End If
            Catch ex As Exception
                ' A failure, including a Nothing argument, reaches the caller only as this
                ' prefixed message, without the original exception attached.
                Dim Message As String = String.Format("CLS_KardexIndCursosDAL.Update: {0}", ex.Message)
                Console.WriteLine(Message)
                Throw New Exception(Message)
            End Try
        End Function

    End Class

End Namespace
