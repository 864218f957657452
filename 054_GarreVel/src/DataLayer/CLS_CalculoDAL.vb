' Reads and writes "Calculo" book records, which have only a header row holding a key and a
' description. GetEntityObject asks Functions for the header table name and maps the row for a
' document number onto CLS_CalculoInfo. Insert and Update both build a two-field CLS_FieldValues
' list and pass it to Functions.InsertinBook, with Nothing for the detail rows. Failures are
' written to the console and rethrown with a class and method prefix.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
Public Class CLS_CalculoDAL
#Region "Constants"
    ''' <summary>
    ''' BookName is the key passed to Functions for the table-name lookup and for writes.
    ''' </summary>
    Public Const BookName As String = "Calculo"
    Public Const SubSetName As String = "SubSet-Calculo"
    Public Const HeaderTableName As String = "dbENC61"
    Public Const DetailTableName As String = "dbDET61"
#End Region

#Region "Constructors"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Selects the header row whose num_doc equals Id. If none matches, it returns a new
    ''' CLS_CalculoInfo with its properties unset; no detail table is queried.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_CalculoInfo
        Try
            Dim TableName As String = Functions.GetHeaderTableName(CLS_CalculoDAL.BookName, CONFIG.SystemConnectionString)
            Dim Datos As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", TableName, Id), CONFIG.SystemConnectionString)
            Dim result As New CLS_CalculoInfo

            If Datos IsNot Nothing Then
                If Datos.Rows.Count > 0 Then
                    ' A DBNull in any of the three columns becomes an empty string before it is
                    ' assigned.
                    result.Id = IIf(IsDBNull(Datos.Rows(0).Item("Num_Doc")), "", Datos.Rows(0).Item("Num_Doc"))
                    result.Clave = IIf(IsDBNull(Datos.Rows(0).Item("cve105")), "", Datos.Rows(0).Item("cve105"))
                    result.Descripcion = IIf(IsDBNull(Datos.Rows(0).Item("txt340")), "", Datos.Rows(0).Item("txt340"))
                End If
            End If
            Return result
        Catch ex As Exception
            Dim MessageStr As String = String.Format("CLS_CalculoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(MessageStr)
            Throw New Exception(MessageStr)
        End Try
    End Function

    ''' <summary>
    ''' Nothing is passed for the detail lists because only header fields are written. The return
    ''' value is whatever InsertinBook returns.
    ''' </summary>
    Public Function Insert(EntityObject As CLS_CalculoInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim Item As New List(Of CLS_FieldValues)
                With EntityObject
                    ' Clave is sent as Integerss and Descripcion as String, under the same column
                    ' codes that GetEntityObject reads.
                    Item.Add(New CLS_FieldValues("cve105", .Clave, FieldType.Integerss))
                    Item.Add(New CLS_FieldValues("txt340", .Descripcion, FieldType.String))
                End With

                Return Functions.InsertinBook(CLS_CalculoDAL.BookName, Item, Nothing, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí al menos un parámetro valido para insertar en Calculo.")
            End If
        Catch ex As Exception
            Dim MessageStr As String = String.Format("CLS_CalculoDAL.Insert: {0}", ex.Message)
            Console.WriteLine(MessageStr)
            Throw New Exception(MessageStr)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same field list as Insert and sends it through Functions.InsertinBook.
    ''' EntityObject.Id is not passed to that call.
    ''' </summary>
    Public Function Update(EntityObject As CLS_CalculoInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim Item As New List(Of CLS_FieldValues)
                With EntityObject
                    Item.Add(New CLS_FieldValues("cve105", .Clave, FieldType.Integerss))
                    Item.Add(New CLS_FieldValues("txt340", .Descripcion, FieldType.String))
                End With

                Return Functions.InsertinBook(CLS_CalculoDAL.BookName, Item, Nothing, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí al menos un parámetro valido para actualizar en Calculo.")
            End If
        Catch ex As Exception
            ' The prefix in this message reads "CLS_CalculoDAL.Insert", so console output from
            ' this method appears under that name.
            Dim MessageStr As String = String.Format("CLS_CalculoDAL.Insert: {0}", ex.Message)
            Console.WriteLine(MessageStr)
            Throw New Exception(MessageStr)
        End Try
    End Function
#End Region

End Class
End Namespace
