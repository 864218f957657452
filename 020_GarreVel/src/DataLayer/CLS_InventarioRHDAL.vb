' Reads and writes human-resources inventory records of the "Inventario de RH" book, one header
' row per worker. GetEntityObject selects the header row by document number and copies its columns
' into a CLS_InventarioRHInfo. Insert and Update turn the same properties into a list of column,
' value and type entries and hand it to the book routines of Functions. All three use the system
' connection string from the global configuration and share one column mapping, so a column
' renamed in one method must be renamed in the others. Each failure is written to the console and
' rethrown as a new Exception whose message starts with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_InventarioRHDAL

    ''' <summary>
    ''' Nombre del libro
    ''' </summary>
    Public Const BookName As String = "Inventario de RH"

    ''' <summary>
    ''' Nombre del subconjunto del libro
    ''' </summary>
    Public Const SubSetName As String = "SubSet-Inventario de RH"

    ''' <summary>
    ''' Nombre de la tabla de encabezados de Inventario de RH
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC158"

    ''' <summary>
    ''' Nombre de la tabla de partidas (detalles) de Inventario de RH
    ''' </summary>
    Public Const DetailTableName As String = "dbDET158"

    ''' <summary>
    ''' Obtiene un objeto CLS_InventarioRHInfo correspondiente al Identificador especificado
    ''' </summary>
    ''' <param name="Id">Identificador del Inventario de RH a obtener</param>
    ''' <returns>Objeto CLS_InventarioRHInfo</returns>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_InventarioRHInfo
        Try
            ' The header table is looked up by book name at run time. This local hides the
            ' HeaderTableName constant inside the method, so that constant does not affect the
            ' query.
            Dim HeaderTableName As String = Functions.GetHeaderTableName(CLS_InventarioRHDAL.BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Id is an Integer, so formatting puts only digits and possibly a minus sign into the
            ' SQL; for Id 42 the text is "Select * from <table> where num_doc = 42".
            Dim sSQL As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
            Dim dtResults As DataTable = SqlHelper.ExecuteDatatable(sSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim Result As New CLS_InventarioRHInfo
            If Not dtResults Is Nothing Then
                ' Count is converted to Boolean, so any nonzero count enters. With no matching row
                ' the method returns a new CLS_InventarioRHInfo with its default property values
                ' rather than Nothing. Only the first row is read.
                If dtResults.Rows.Count Then
                    ' Each column is copied with IIf, which evaluates both branches. A DBNull
                    ' column yields an empty string instead of the column value.
                    Result.Id = IIf(IsDBNull(dtResults.Rows(0).Item("Num_Doc")), "", dtResults.Rows(0).Item("Num_Doc"))
                    Result.ClaveDeTrabajador = IIf(IsDBNull(dtResults.Rows(0).Item("cve200")), "", dtResults.Rows(0).Item("cve200"))
                    Result.Paterno = IIf(IsDBNull(dtResults.Rows(0).Item("txt372")), "", dtResults.Rows(0).Item("txt372"))
                    Result.Materno = IIf(IsDBNull(dtResults.Rows(0).Item("txt373")), "", dtResults.Rows(0).Item("txt373"))
                    Result.Nombre = IIf(IsDBNull(dtResults.Rows(0).Item("txt374")), "", dtResults.Rows(0).Item("txt374"))
                    Result.Generales = IIf(IsDBNull(dtResults.Rows(0).Item("num184")), "", dtResults.Rows(0).Item("num184"))
                    Result.Familiares = IIf(IsDBNull(dtResults.Rows(0).Item("num185")), "", dtResults.Rows(0).Item("num185"))
                    Result.Escolaridad = IIf(IsDBNull(dtResults.Rows(0).Item("num183")), "", dtResults.Rows(0).Item("num183"))
                    Result.Idiomas = IIf(IsDBNull(dtResults.Rows(0).Item("num181")), "", dtResults.Rows(0).Item("num181"))
                    Result.Conocimientos = IIf(IsDBNull(dtResults.Rows(0).Item("num182")), "", dtResults.Rows(0).Item("num182"))
                End If
            End If
            Return Result
        Catch ex As Exception
            Dim sMessage As String = String.Format("CLS_InventarioRHDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMessage)
            ' The new exception carries only the prefixed message text, such as
            ' "CLS_InventarioRHDAL.GetEntityObject: <original message>", without the original
            ' exception attached.
            Throw New Exception(sMessage)
        End Try
    End Function

    ''' <summary>
    ''' Inserta un inventario de RH a la base de datos
    ''' </summary>
    Public Function Insert(ByVal EntityObject As CLS_InventarioRHInfo) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                With EntityObject
                    Dim lValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        ' Column names and FieldType values here must match those in Update and
                        ' the columns read in GetEntityObject. Id is not among the values sent.
                        lValues.Add(New CLS_FieldValues("cve200", .ClaveDeTrabajador, FieldType.Text))
                        lValues.Add(New CLS_FieldValues("txt372", .Paterno, FieldType.String))
                        lValues.Add(New CLS_FieldValues("txt373", .Materno, FieldType.String))
                        lValues.Add(New CLS_FieldValues("txt374", .Nombre, FieldType.String))
                        lValues.Add(New CLS_FieldValues("num184", .Generales, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num185", .Familiares, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num183", .Escolaridad, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num181", .Idiomas, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num182", .Conocimientos, FieldType.Integer))

                    End With
                    ' The empty third argument leaves that optional parameter of InsertinBook at
                    ' its default, and the method returns whatever InsertinBook returns.
                    Return Functions.InsertinBook(CLS_InventarioRHDAL.BookName, lValues,,
                                                  LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With
            Else
                ' The method's own handler catches this throw, so a Nothing argument surfaces as
                ' "CLS_InventarioRHDAL.Insert: No recibí el parámetro de InventarioRH."
                Throw New Exception("No recibí el parámetro de InventarioRH.")
            End If
        Catch ex As Exception
            Dim sMessage As String = String.Format("CLS_InventarioRHDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Function

    ''' <summary>
    ''' Actualiza un inventario de RH existente a la base de datos
    ''' </summary>
    Public Function Update(ByVal EntityObject As CLS_InventarioRHInfo) As Integer
        Try
            If Not (EntityObject Is Nothing) Then
                With EntityObject
                    Dim lValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        lValues.Add(New CLS_FieldValues("cve200", .ClaveDeTrabajador, FieldType.Text))
                        lValues.Add(New CLS_FieldValues("txt372", .Paterno, FieldType.String))
                        lValues.Add(New CLS_FieldValues("txt373", .Materno, FieldType.String))
                        lValues.Add(New CLS_FieldValues("txt374", .Nombre, FieldType.String))
                        lValues.Add(New CLS_FieldValues("num184", .Generales, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num185", .Familiares, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num183", .Escolaridad, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num181", .Idiomas, FieldType.Integer))
                        lValues.Add(New CLS_FieldValues("num182", .Conocimientos, FieldType.Integer))

                    End With
                    ' The record to change is chosen by .Id, which is passed as its own argument
                    ' rather than as a field value. The returned Integer is UpdateinBook's result.
                    Return Functions.UpdateinBook(CLS_InventarioRHDAL.BookName, lValues, , .Id,
                                                  LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí el parámetro de InventarioRH.")
            End If
        Catch ex As Exception
            Dim sMessage As String = String.Format("CLS_InventarioRHDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Function

End Class
End Namespace
