' Reads and writes one record of the book named by BookName, held in a single header row with
' three text columns and one date. GetEntityObject looks up the header table through Functions and
' copies the row whose num_doc equals the Id into a CLS_GeneralesTrabajadorInfo. Null text columns
' default to an empty string and a null date defaults to Nothing. Insert and Update build the same
' four-entry CLS_FieldValues list from that object and pass it to Functions with no detail rows.
' On failure, each method prints the error and rethrows a new Exception containing only the
' message.
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

    Public Class CLS_GeneralesTrabajadorDAL
        Public Const BookName As String = "Generales Trabajador"
        Public Const SubSetName As String = "SubSet-Generales Trabajador"
        Public Const HeaderTableName As String = "dbENC157"
        Public Const DetailTableName As String = "dbDET157"

        ''' <summary>
        ''' When no header row exists for the Id, the returned object keeps its constructor defaults
        ''' instead of raising an error.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Int32) As CLS_GeneralesTrabajadorInfo
            Try
                Dim cHeader As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim dt As DataTable
                dt = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", cHeader, Id),
                                                CONFIG.SystemConnectionString)
                Dim Item As New CLS_GeneralesTrabajadorInfo
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' Only row 0 is used. IIf evaluates both arguments, so the DBNull check merely
                    ' selects the assigned value.
                    Item.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    Item.Casa = IIf(IsDBNull(dt.Rows(0)("txt368")), "", dt.Rows(0)("txt368"))
                    Item.NombredelConyuge = IIf(IsDBNull(dt.Rows(0)("txt369")), "", dt.Rows(0)("txt369"))
                    ' fha370 defaults to Nothing rather than an empty string, so a null date
                    ' arrives as Nothing converted to the property's type.
                    Item.FechaNacimiento = IIf(IsDBNull(dt.Rows(0)("fha370")), Nothing, dt.Rows(0)("fha370"))
                    ' EdadConyuge is read from a text column and kept as text; it is not computed
                    ' from the birth date.
                    Item.EdadConyuge = IIf(IsDBNull(dt.Rows(0)("txt371")), "", dt.Rows(0)("txt371"))
                End If
                Return Item
            Catch ex As Exception
                ' The new exception carries the method name and the original message, but not the
                ' original type or stack trace.
                Dim msg As String = String.Format("CLS_GeneralesTrabajadorDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Int32 reported by Functions.InsertinBook.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_GeneralesTrabajadorInfo) As Int32
            Try
                If EntityObject IsNot Nothing Then
                    Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With EntityObject
                        ' The four columns and their field types mirror the mapping in
                        ' GetEntityObject, so a column added there must also be added here and in
                        ' Update.
                        header.Add(New CLS_FieldValues("txt368", .Casa, ModEnums.FieldType.FieldTypeString))
                        header.Add(New CLS_FieldValues("txt369", .NombredelConyuge, ModEnums.FieldType.FieldTypeString))
                        header.Add(New CLS_FieldValues("fha370", .FechaNacimiento, ModEnums.FieldType.FieldTypeDateTime))
                        header.Add(New CLS_FieldValues("txt371", .EdadConyuge, ModEnums.FieldType.FieldTypeString))
                    End With
                    Return Functions.InsertinBook(BookName, header, Nothing, CONFIG.SystemConnectionString)
                Else
                    ' A Nothing argument is raised here and then rewrapped by the Catch below.
                    Throw New Exception("No recibí el parámetro de Generales Trabajador.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_GeneralesTrabajadorDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_GeneralesTrabajadorInfo) As Int32
            Try
                If EntityObject IsNot Nothing Then
                    ' Builds the same header list as Insert, so the two lists have to stay
                    ' identical whenever columns change.
                    Dim header As List(Of CLS_FieldValues) = New List(Of CLS_FieldValues)
                    With EntityObject
                        header.Add(New CLS_FieldValues("txt368", .Casa, ModEnums.FieldType.FieldTypeString))
                        header.Add(New CLS_FieldValues("txt369", .NombredelConyuge, ModEnums.FieldType.FieldTypeString))
                        header.Add(New CLS_FieldValues("fha370", .FechaNacimiento, ModEnums.FieldType.FieldTypeDateTime))
                        header.Add(New CLS_FieldValues("txt371", .EdadConyuge, ModEnums.FieldType.FieldTypeString))
                    End With
                    Return Functions.InsertinBook(BookName, header, Nothing, CONFIG.SystemConnectionString)
                Else
                    Throw New Exception("No recibí el parámetro de Generales Trabajador.")
                End If
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_GeneralesTrabajadorDAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class
End Namespace
