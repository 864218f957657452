' Reads and writes "Calculo" records, which have only a header row holding a clave and a
' description. GetEntityObject resolves the header table from BookName, selects by num_doc and
' maps the first row. Insert and Update build a two-field CLS_FieldValues list and pass Nothing as
' the detail argument to InsertinBook or UpdateinBook. Failures are written to the console and
' rethrown with the method name as a prefix.
Imports LORVAVEX
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
Public Class CLS_CalculoDAL
    ''' <summary>
    ''' Every book call in this class is keyed on this name.
    ''' </summary>
    Public Const BookName As String = "Calculo"
    Public Const SubSetName As String = "SubSet-Calculo"
    Public Const HeaderTableName As String = "dbENC61"
    Public Const DetailTableName As String = "dbDET61"
    ''' <summary>
    ''' Returns a blank CLS_CalculoInfo when no row has num_doc equal to Id. DBNull columns map to
    ''' an empty string; Id 7 queries "... where num_doc = 7".
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_CalculoInfo
        Try
            Dim HeaderTable As String = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim sql As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            Dim dt As DataTable = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
            Dim EntityObject As New EntityObjects.CLS_CalculoInfo()
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                EntityObject.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                EntityObject.Clave = IIf(IsDBNull(dt.Rows(0).Item("cve105")), "", dt.Rows(0).Item("cve105"))
                EntityObject.Descripcion = IIf(IsDBNull(dt.Rows(0).Item("txt340")), "", dt.Rows(0).Item("txt340"))
            End If
            Return EntityObject
        Catch ex As Exception
            Dim message As String = String.Format("CLS_CalculoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function
    Public Function Insert(EntityObject As GarreVel.EntityObjects.CLS_CalculoInfo) As Integer
        Try
            If (EntityObject IsNot Nothing) Then
                Dim EntityTemp As EntityObjects.CLS_CalculoInfo = EntityObject
                Dim Values As New List(Of CLS_FieldValues)
                With EntityObject
                    Values.Add(New CLS_FieldValues("cve105", .Clave, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                    Values.Add(New CLS_FieldValues("txt340", .Descripcion, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                End With
                ' Passes Nothing, not an empty list, as the detail argument, since this book has
                ' only header fields.
                Dim rowId As Integer = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, Values, Nothing, [GLOBAL].CONFIG.SystemConnectionString)
                Return rowId
            Else
                ' Thrown inside the Try, so the caller receives it re-wrapped as
                ' "CLS_CalculoDAL.Insert: " followed by this text.
                Throw New Exception("No recibí al menos un parámetro valido para insertar en Calculo.")
            End If
        Catch ex As Exception
            Dim message As String = String.Format("CLS_CalculoDAL.Insert: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function
    Public Function Update(EntityObject As GarreVel.EntityObjects.CLS_CalculoInfo) As Integer
        Try
            If (EntityObject IsNot Nothing) Then
                Dim EntityTemp As EntityObjects.CLS_CalculoInfo = EntityObject
                Dim Values As New List(Of CLS_FieldValues)
                With EntityObject
                    Values.Add(New CLS_FieldValues("cve105", .Clave, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                    Values.Add(New CLS_FieldValues("txt340", .Descripcion, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                End With
                ' EntityTemp.Id is passed alongside the two fields. It is the value
                ' GetEntityObject fills from Num_Doc, so an entity read first carries its document
                ' number.
                Dim rowId As Integer = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, Values, Nothing, EntityTemp.Id, [GLOBAL].CONFIG.SystemConnectionString)
                Return rowId
            Else
                Throw New Exception("No recibí al menos un parámetro valido para actualizar en Calculo.")
            End If
        Catch ex As Exception
            Dim message As String = String.Format("CLS_CalculoDAL.Update: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function
End Class
End Namespace
