' Maps a header-only record in the "Frecuencia" book, holding a description text and a key, to and
' from CLS_FrecuenciaInfo. GetEntityObject resolves the header table through the book library and
' copies one row into the object. Insert and Update turn the two properties into CLS_FieldValues
' and pass them to InsertinBook or UpdateinBook, with Nothing in place of detail rows. Errors are
' written to the console and rethrown as a new Exception tagged with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects
Namespace DataLayer

Public Class CLS_FrecuenciaDAL

    Public Const BookName As String = "Frecuencia"
    Public Const SubSetName As String = "SubSet-Frecuencia"

    Public Const HeaderTableName As String = "dbENC60"
    Public Const DetailTableName As String = "dbDET60"

    'Cargar un objeto Frecuencia
    Function GetEntityObject(ByVal Id As Integer) As CLS_FrecuenciaInfo
        ' Returns a new, default-filled CLS_FrecuenciaInfo when no row has the requested num_doc,
        ' and any null column is turned into an empty string.
        Try
            Dim _table As String
            Dim _sql As String
            Dim _dt As DataTable
            Dim _Frecuencia As CLS_FrecuenciaInfo

            _table = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            _sql = String.Format("Select * from {0} where num_doc = {1}", _table, Id)
            _dt = SqlHelper.ExecuteDatatable(_sql, CONFIG.SystemConnectionString)

            _Frecuencia = New CLS_FrecuenciaInfo

            ' Only the first matching row is used.
            If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 Then
                _Frecuencia.Id = IIf(IsDBNull(_dt.Rows(0)("Num_Doc")), "", _dt.Rows(0)("Num_Doc"))
                _Frecuencia.Descripcion = IIf(IsDBNull(_dt.Rows(0)("txt86")), "", _dt.Rows(0)("txt86"))
                _Frecuencia.Clave = IIf(IsDBNull(_dt.Rows(0)("cve104")), "", _dt.Rows(0)("cve104"))
            End If
            Return _Frecuencia

        Catch ex As Exception
            Dim _msg As String = "CLS_FrecuenciaDAL.GetEntityObject: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

    'Insertar un nuevo Frecuencia
    Function Insert(ByVal EntityObject As CLS_FrecuenciaInfo) As Integer
        ' Descripcion goes to txt86 with type txt and Clave to cve104 with type cve. These column
        ' names must stay in step with the ones read in GetEntityObject.
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim _HeaderTable As New List(Of CLS_FieldValues)
                    With EntityObject
                        _HeaderTable.Add(New CLS_FieldValues("txt86", .Descripcion, ModEnums.FieldType.txt))
                        _HeaderTable.Add(New CLS_FieldValues("cve104", .Clave, ModEnums.FieldType.cve))
                    End With

                    ' Nothing in the detail argument means no detail rows are written for this
                    ' book, and the library's integer result is returned as is.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, _HeaderTable, Nothing, CONFIG.SystemConnectionString)

                End With
            Else
                Throw New Exception("No recibí al menos un parámetro valido para insertar en Frecuencia.")
            End If
        Catch ex As Exception
            Dim _msg As String = "CLS_FrecuenciaDAL.Insert: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

    'Actualizar Frecuencia
    Function Update(ByVal EntityObject As CLS_FrecuenciaInfo) As Integer
        Try
            ' Update sends the same two fields as Insert, plus .Id to select the record to change.
            If Not EntityObject Is Nothing Then
                With EntityObject

                    Dim _HeaderTable As New List(Of CLS_FieldValues)
                    With EntityObject
                        _HeaderTable.Add(New CLS_FieldValues("txt86", .Descripcion, ModEnums.FieldType.txt))
                        _HeaderTable.Add(New CLS_FieldValues("cve104", .Clave, ModEnums.FieldType.cve))
                    End With

                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, _HeaderTable, Nothing, .Id, CONFIG.SystemConnectionString)

                End With
            Else
                Throw New Exception("No recibí al menos un parámetro valido para actualizar en Frecuencia.")
            End If

        Catch ex As Exception
            ' The rethrown exception keeps only the message text, prefixed with the class and
            ' method name.
            Dim _msg As String = "CLS_FrecuenciaDAL.Update: " & ex.Message
            Console.WriteLine(_msg)
            Throw New Exception(_msg)
        End Try
    End Function

End Class
End Namespace
