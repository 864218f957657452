' Reads and writes note-register records made of one header row plus detail rows. GetEntityObject
' looks up the header and detail table names by BookName. It then loads the header by document
' number and every matching detail row into one CLS_RegistroNotasInfo. Insert and Update turn the
' same object into a header field list and one field list per detail item, then pass them with
' BookName and the system connection string to the book routines. All three methods handle
' failures the same way: they log the error and throw a new exception.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.ENUMS
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
    ''' <summary>
    ''' Manejo de acceso a la base de datos para este objeto
    ''' </summary>
    Public Class CLS_RegistroNotasDAL
        'CONSTANTES PARA TABLAS
        Public Const BookName As String = "Registro de Notas"
        Public Const SubSetName As String = "SubSet-Registro de Notas"
        Public Const HeaderTableName As String = "dbENC79"
        Public Const DetailTableName As String = "dbDET79"

        ''' <summary>
        ''' Genera y rellena un objeto CLS_RegistroNotasInfo de acuerdo al Id indicado. 
        ''' </summary>
        ''' <returns>Objeto de tipo CLS_RegistroNotasInfo</returns>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_RegistroNotasInfo
            Try
                ' Both table names come from lookups keyed by BookName on each call, not from the
                ' HeaderTableName and DetailTableName constants.
                Dim headerTabName As String = GetHeaderTableName(BookName, SystemConnectionString)
                Dim detailTabName As String = GetDetailTableName(BookName, SystemConnectionString)
                ' Id is an Integer, so it formats as a plain number: Id 42 gives "where num_doc =
                ' 42".
                Dim SQL As String = String.Format("Select * from {0} where num_doc = {1}", headerTabName, Id)
                Dim dt As Data.DataTable = SqlHelper.ExecuteDatatable(SQL, SystemConnectionString)

                Dim RegistroNotas As New CLS_RegistroNotasInfo

                ' If no header row matches, the object keeps its default Id and Descripcion, and
                ' the detail query below still runs.
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches before it chooses one, so the column is read
                    ' even when it holds DBNull.
                    RegistroNotas.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                    RegistroNotas.Descripcion = IIf(IsDBNull(dt.Rows(0).Item("txt158")), "", dt.Rows(0).Item("txt158"))
                End If

                ' Because of the num_doc>0 condition, an Id of zero or below never returns detail
                ' rows, although the header query has no such check.
                SQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", detailTabName, Id)
                dt = SqlHelper.ExecuteDatatable(SQL, SystemConnectionString)
                Dim ListaDetalle As New List(Of CLS_RegistroNotasDETInfo)
                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each drDet As Data.DataRow In dt.Rows
                        Dim RegistroNotasDET = New CLS_RegistroNotasDETInfo
                        RegistroNotasDET.FechaRegistro = IIf(IsDBNull(drDet("fha159")), 0, drDet("fha159"))
                        RegistroNotasDET.Detalle = IIf(IsDBNull(drDet("txt160")), 0, drDet("txt160"))
                        ' Detail entries follow the row order of the data table, and the query has
                        ' no ORDER BY.
                        RegistroNotas.Detalle.Add(RegistroNotasDET)
                    Next
                End If


                Return RegistroNotas

            Catch ex As Exception
                ' The caught exception is replaced by a new one that carries only the prefixed
                ' message, so callers lose the original type and stack trace. Insert and Update do
                ' the same.
                Dim Msg As String = String.Format("CLS_RegistroNotasDAL.GetEntityObject: {0}", ex.Message)
                System.Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        Public Function Insert(ByVal EntityObject As CLS_RegistroNotasInfo) As Integer
            Try
                ' A Nothing argument throws here and is then caught below, so the caller sees
                ' "CLS_RegistroNotasDAL.Insert: No recibí un parámetro valido para
                ' RegistroNotas.".
                If (EntityObject IsNot Nothing) Then
                    Dim Fields As New List(Of CLS_FieldValues)
                    With EntityObject
                        Fields.Add(New CLS_FieldValues("txt158", .Descripcion, FieldType.fdString))
                    End With

                    Dim rows As New List(Of List(Of CLS_FieldValues))
                    ' Each detail item becomes one inner list holding fha159 then txt160, so rows
                    ' matches Detalle by position. An empty Detalle sends an empty rows list.
                    For Each item In EntityObject.Detalle
                        Dim detail As New List(Of CLS_FieldValues)
                        With item
                            detail.Add(New CLS_FieldValues("fha159", .FechaRegistro, FieldType.fdDate))
                            detail.Add(New CLS_FieldValues("txt160", .Detalle, FieldType.fdString))
                        End With
                        rows.Add(detail)
                    Next

                    Return InsertinBook(BookName, Fields, rows, SystemConnectionString)
                Else
                    Throw New Exception("No recibí un parámetro valido para RegistroNotas.")
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format("CLS_RegistroNotasDAL.Insert: {0}", ex.Message)
                System.Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

        Public Function Update(ByVal EntityObject As CLS_RegistroNotasInfo) As Integer
            Try
                If (EntityObject IsNot Nothing) Then
                    With EntityObject

                        Dim Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            Fields.Add(New CLS_FieldValues("txt158", .Descripcion, FieldType.fdString))
                        End With

                        Dim rows As New List(Of List(Of CLS_FieldValues))
                        For Each item In EntityObject.Detalle
                            Dim detail As New List(Of CLS_FieldValues)
                            With item
                                detail.Add(New CLS_FieldValues("fha159", .FechaRegistro, FieldType.fdDate))
                                detail.Add(New CLS_FieldValues("txt160", .Detalle, FieldType.fdString))
                            End With
                            rows.Add(detail)
                        Next

                        ' Update sends the same field lists as Insert, plus .Id to pick the record
                        ' to change. The returned Integer comes straight from UpdateinBook.
                        Return UpdateinBook(BookName, Fields, rows, .Id, SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para RegistroNotas.")
                End If
            Catch ex As Exception
                Dim Msg As String = String.Format("CLS_RegistroNotasDAL.Update: {0}", ex.Message)
                System.Console.WriteLine(Msg)
                Throw New Exception(Msg)
            End Try
        End Function

    End Class
End Namespace
