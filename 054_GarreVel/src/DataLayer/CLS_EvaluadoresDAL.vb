' Reads and writes "Evaluadores" records, which have only a header: each record is one row of the
' book's header table, and no detail list is built. GetEntityObject resolves the header table name
' through Functions and copies Num_Doc plus four columns into a CLS_EvaluadoresInfo. Insert and
' Update send the same four column codes with the same field types and pass Nothing for the detail
' part, so all three methods must change together when a column is added. Failures come back as a
' new Exception whose message is prefixed with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports GarreVel.EntityObjects
Namespace DataLayer
Public Class CLS_EvaluadoresDAL

#Region "Declaraciones"
    Public Const BookName As String = "Evaluadores"
    Public Const SubSetName As String = "SubSet-Evaluadores"
    ''' <summary>
    ''' The methods below get the table name from Functions and do not read these constants.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC118"
    Public Const DetailTableName As String = "dbDET118"
#End Region

#Region "Constructores"
#End Region

#Region "Funciones"
    Public Function GetEntityObject(Id As Integer) As CLS_EvaluadoresInfo
        Try
            ' This local shadows the class constant of the same name.
            Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim myDataTable As DataTable = DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id), CONFIG.SystemConnectionString)
            Dim entity As New CLS_EvaluadoresInfo

            ' A missing record still returns a new entity rather than Nothing, with its properties
            ' left at their defaults.
            If Not myDataTable Is Nothing AndAlso myDataTable.Rows.Count > 0 Then
                ' Each null column becomes "", and IIf reads the column twice because it evaluates
                ' both branches.
                entity.Id = IIf(IsDBNull(myDataTable.Rows(0)("Num_Doc")), "", myDataTable.Rows(0)("Num_Doc"))
                entity.Clave = IIf(IsDBNull(myDataTable.Rows(0)("cve169")), "", myDataTable.Rows(0)("cve169"))
                entity.Nombre = IIf(IsDBNull(myDataTable.Rows(0)("txt260")), "", myDataTable.Rows(0)("txt260"))
                entity.TipodeEvaluador = IIf(IsDBNull(myDataTable.Rows(0)("txt261")), "", myDataTable.Rows(0)("txt261"))
                entity.Nota = IIf(IsDBNull(myDataTable.Rows(0)("txt262")), "", myDataTable.Rows(0)("txt262"))
            End If

            Return entity
        Catch ex As Exception
            Dim myError As String = String.Format("CLS_EvaluadoresDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(myError)
            Throw New Exception(myError)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_EvaluadoresInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim HeaderFields As New List(Of CLS_FieldValues)
                With EntityObject
                    HeaderFields.Add(New CLS_FieldValues("cve169", .Clave, ModEnums.FieldType.cString))
                    HeaderFields.Add(New CLS_FieldValues("txt260", .Nombre, ModEnums.FieldType.cRemarks))
                    HeaderFields.Add(New CLS_FieldValues("txt261", .TipodeEvaluador, ModEnums.FieldType.cRemarks))
                    HeaderFields.Add(New CLS_FieldValues("txt262", .Nota, ModEnums.FieldType.cRemarks))

                End With

                ' Nothing is passed as the detail fields because this book has only a header; the
                ' method returns whatever InsertinBook returns.
                Return Functions.InsertinBook(BookName, HeaderFields, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' The surrounding Catch rewraps this, so the caller sees
                ' "CLS_EvaluadoresDAL.Insert: No recibí el parámetro de Evaluadores."
                Throw New Exception("No recibí el parámetro de Evaluadores.")
            End If
        Catch ex As Exception
            Dim myError As String = String.Format("CLS_EvaluadoresDAL.Insert: {0}", ex.Message)
            Console.WriteLine(myError)
            Throw New Exception(myError)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_EvaluadoresInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim HeaderFields As New List(Of CLS_FieldValues)
                With EntityObject
                    ' These header fields must match Insert field for field, so that an updated
                    ' record reads back the same way.
                    HeaderFields.Add(New CLS_FieldValues("cve169", .Clave, ModEnums.FieldType.cString))
                    HeaderFields.Add(New CLS_FieldValues("txt260", .Nombre, ModEnums.FieldType.cRemarks))
                    HeaderFields.Add(New CLS_FieldValues("txt261", .TipodeEvaluador, ModEnums.FieldType.cRemarks))
                    HeaderFields.Add(New CLS_FieldValues("txt262", .Nota, ModEnums.FieldType.cRemarks))

                End With

                ' EntityObject.Id selects the record, and, as in Insert, no detail fields are
                ' sent.
                Return Functions.UpdateinBook(BookName, HeaderFields, Nothing, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Evaluadores.")
            End If
        Catch ex As Exception
            ' Only the message text is kept; the original exception and its stack trace are not
            ' attached to the new one.
            Dim myError As String = String.Format("CLS_EvaluadoresDAL.Update: {0}", ex.Message)
            Console.WriteLine(myError)
            Throw New Exception(myError)
        End Try
    End Function


#End Region

End Class
End Namespace
