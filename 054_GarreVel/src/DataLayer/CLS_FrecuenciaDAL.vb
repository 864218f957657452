' Reads and writes one record of the book named by BookName, using only a header row with a text
' description (txt86) and a numeric key (cve104). GetEntityObject looks up the header table
' through Functions and maps the row whose num_doc equals the Id into a CLS_FrecuenciaInfo. Insert
' and Update turn that object back into a CLS_FieldValues list and pass Nothing for the detail
' set, so no detail rows are read or written. On failure, each method prints the error and
' rethrows a new Exception that holds the message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

    Public Class CLS_FrecuenciaDAL
        Public Const BookName As String = "Frecuencia"
        Public Const SubSetName As String = "SubSet-Frecuencia"
        Public Const HeaderTableName As String = "dbENC60"
        Public Const DetailTableName As String = "dbDET60"

        ''' <summary>
        ''' An unmatched Id still returns a new CLS_FrecuenciaInfo with constructor defaults, so
        ''' callers must inspect its fields to tell that nothing was found.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Int32) As CLS_FrecuenciaInfo
            Try
                Dim cHeader As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim dt As DataTable
                dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", cHeader, Id),
                                                CONFIG.SystemConnectionString)
                Dim Item As New CLS_FrecuenciaInfo
                ' Only row 0 is read. IIf evaluates both arguments, so a DBNull column simply
                ' selects the empty-string default.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Item.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    Item.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt86")), "", dt.Rows(0)("txt86"))
                    Item.Clave = IIf(IsDBNull(dt.Rows(0)("cve104")), "", dt.Rows(0)("cve104"))
                End If
                Return Item
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FrecuenciaDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As CLS_FrecuenciaInfo) As Int32
            Try
                If EntityObject IsNot Nothing Then
                    Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Column names and order must match the mapping in GetEntityObject: txt86
                        ' for Descripcion and cve104 for Clave.
                        header.Add(New CLS_FieldValues("txt86", .Descripcion, ModEnums.FieldType.FieldTypeString))
                        header.Add(New CLS_FieldValues("cve104", .Clave, ModEnums.FieldType.FieldTypeNumeric))
                    End With
                    ' No detail list is built for this book, so Nothing is passed in the detail
                    ' position.
                    Return Functions.InsertinBook(BookName, header, Nothing, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí al menos un parámetro valido para insertar en Frecuencia.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FrecuenciaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_FrecuenciaInfo) As Int32
            Try
                ' A Nothing argument raises an exception that the Catch below rewraps with a
                ' prefixed message.
                If EntityObject IsNot Nothing Then
                    Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With EntityObject
                        header.Add(New CLS_FieldValues("txt86", .Descripcion, ModEnums.FieldType.FieldTypeString))
                        header.Add(New CLS_FieldValues("cve104", .Clave, ModEnums.FieldType.FieldTypeNumeric))
                    End With
                    Return Functions.InsertinBook(BookName, header, Nothing, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí al menos un parámetro valido para actualizar en Frecuencia.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_FrecuenciaDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function


    End Class
End Namespace
