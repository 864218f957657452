' Reads, inserts and updates a "tipos de integracion" record in book storage, mapping a
' CLS_TiposintegracionInfo header and its CLS_TiposintegracionDETInfo detail rows to generic
' column names such as num_doc, txt4, cve6 and num2 to num8. Reading queries the header and detail
' tables by document number through SqlHelper. Writing builds lists of CLS_FieldValues and hands
' them to Functions.InsertinBook or Functions.UpdateinBook, keyed by BookName. The
' column-to-property mapping is repeated in all three methods, so a column added or renamed in one
' must be changed in the others to keep round trips consistent. Every method reports a failure by
' printing a prefixed message and throwing a new Exception that carries that text.
Imports GarreVel.EntityObjects
Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace DataLayer

Public Class CLS_TiposintegracionDAL


    ''' <summary>
    ''' BookName is the key that every Functions call uses to locate this book's tables and to
    ''' insert or update its rows.
    ''' </summary>
    Public Const BookName As String = "tipos de integracion"
    Public Const SubSetName As String = "SubSet-tipos de integracion"
    ''' <summary>
    ''' GetEntityObject declares locals with these same names, looked up from BookName, so inside
    ''' that method these constants are shadowed and the queried tables come from the lookup.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC4"
    Public Const DetailTableName As String = "dbDET4"

#Region "Select all Methods"

    ''' <summary>
    ''' Returns the header and details for document number Id. A missing header row still yields a
    ''' new entity with default values, and its detail rows are still loaded, so the result is never
    ''' Nothing on success.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_TiposintegracionInfo
        Try
            Dim HeaderTableName As String = Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim DetailTableName As String = Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Id is an Integer, so formatting it straight into the SQL gives a plain number: Id 12
            ' gives "Select * from <header table> where Num_doc = 12".
            Dim Query As String = String.Format("Select * from {0} where Num_doc = {1}", HeaderTableName, Id)
            Dim db As DataTable = SqlHelper.ExecuteDatatable(Query, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim entity As New CLS_TiposintegracionInfo()

            ' Only the first returned row is read, and any further rows with the same num_doc are
            ' ignored.
            If (Not db Is Nothing AndAlso db.Rows.Count > 0) Then
                ' A DBNull header column is replaced by an empty string. Non-null values are
                ' assigned as the query returned them.
                entity.Id = IIf(IsDBNull(db.Rows(0)("num_doc")), "", db.Rows(0)("num_doc"))
                entity.Descripción = IIf(IsDBNull(db.Rows(0)("txt4")), "", db.Rows(0)("txt4"))
                entity.Clave = IIf(IsDBNull(db.Rows(0)("cve6")), "", db.Rows(0)("cve6"))
                entity.Tipo = IIf(IsDBNull(db.Rows(0)("cve7")), "", db.Rows(0)("cve7"))
                entity.CuotaFija = IIf(IsDBNull(db.Rows(0)("num1")), "", db.Rows(0)("num1"))
                entity.claveempresa = IIf(IsDBNull(db.Rows(0)("clave_empresa")), "", db.Rows(0)("clave_empresa"))
                entity.refunica = IIf(IsDBNull(db.Rows(0)("refunica")), "", db.Rows(0)("refunica"))
                entity.INTEGRA = IIf(IsDBNull(db.Rows(0)("INTEGRA")), "", db.Rows(0)("INTEGRA"))
            End If
            ' The num_doc>0 condition means an Id of 0 or below loads no detail rows, even if such
            ' rows exist.
            Query = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
            db = SqlHelper.ExecuteDatatable(Query, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim detallesList As New List(Of CLS_TiposintegracionDETInfo)
            Dim detailInfo As CLS_TiposintegracionDETInfo
            If Not db Is Nothing AndAlso db.Rows.Count > 0 Then
                For Each dr As DataRow In db.Rows
                    ' Each detail row becomes a new CLS_TiposintegracionDETInfo. Here DBNull
                    ' columns default to 0 rather than to the empty string used for the header.
                    detailInfo = New CLS_TiposintegracionDETInfo()
                    'aqui puse cve9 que creo que era.
                    detailInfo.Antiguedad = IIf(IsDBNull(dr("cve9")), 0, dr("cve9"))

                    detailInfo.Diasdeaguinaldo = IIf(IsDBNull(dr("num2")), 0, dr("num2"))
                    detailInfo.Diasvacaciones = IIf(IsDBNull(dr("num3")), 0, dr("num3"))
                    detailInfo.Porcentajeprima = IIf(IsDBNull(dr("num4")), 0, dr("num4"))
                    detailInfo.Pextras = IIf(IsDBNull(dr("num5")), 0, dr("num5"))
                    detailInfo.Pextrasdias = IIf(IsDBNull(dr("num6")), 0, dr("num6"))
                    detailInfo.Factor = IIf(IsDBNull(dr("num7")), 0, dr("num7"))
                    detailInfo.Cuotafija = IIf(IsDBNull(dr("num8")), 0, dr("num8"))
                    detailInfo.Variable = IIf(IsDBNull(dr("variable")), 0, dr("variable"))
                    detailInfo.Importe_Anual = IIf(IsDBNull(dr("Importe_Anual")), 0, dr("Importe_Anual"))

                    ' Details are added to the entity's Detalle collection, one entry per returned
                    ' row.
                    entity.Detalle.Add(detailInfo)
                Next
            End If

            Return entity
        Catch ex As Exception
            ' Only the original message survives, prefixed with class and method, as in
            ' "CLS_TiposintegracionDAL.GetEntityObject: <message>". The caught exception is not
            ' attached as an inner exception.
            Dim Err = String.Format("CLS_TiposintegracionDAL.GetEntityObject: {0}", ex.Message)

            Console.WriteLine(Err)
            Throw New Exception(Err)
        End Try
    End Function

#End Region

#Region "Insert Method"

    ''' <summary>
    ''' Inserta un Objeto En la base de datos
    ''' </summary>
    ''' <param name="EntityObject">Objeto EntityObject a insertar (single o multi)</param>
    ''' <returns>Retorna el Id del Objeto insertado</returns>
    Public Function Insert(EntityObject As CLS_TiposintegracionInfo) As Integer
        Try

            ' A Nothing argument raises the exception in the Else branch, which the Catch then
            ' rewraps, so the caller sees "CLS_TiposintegracionDAL.Insert: No recibí el parámetro
            ' de .".
            If Not EntityObject Is Nothing Then
                Dim obj As CLS_TiposintegracionInfo = CType(EntityObject, CLS_TiposintegracionInfo)


                Dim objFiedValueList As New List(Of CLS_FieldValues)
                'Llena obj header info

                With CType(EntityObject, CLS_TiposintegracionInfo)
                    ' Header columns use the same names that GetEntityObject reads, so a written
                    ' record reads back into the same properties. num_doc is sent from .Id as an
                    ' ordinary value.
                    objFiedValueList.Add(New CLS_FieldValues("num_doc", .Id))
                    objFiedValueList.Add(New CLS_FieldValues("txt4", .Descripción))
                    objFiedValueList.Add(New CLS_FieldValues("cve6", .Clave))
                    objFiedValueList.Add(New CLS_FieldValues("cve7", .Tipo))
                    objFiedValueList.Add(New CLS_FieldValues("num1", .CuotaFija))
                    objFiedValueList.Add(New CLS_FieldValues("clave_empresa", .claveempresa))
                    objFiedValueList.Add(New CLS_FieldValues("refunica", .refunica))
                    objFiedValueList.Add(New CLS_FieldValues("INTEGRA", .INTEGRA))

                End With

                Dim DetailFieldValuesList As New List(Of List(Of CLS_FieldValues))
                'Llena el detalle
                Dim objDetailFieldValues As List(Of CLS_FieldValues)

                ' One inner list is built per detail item, in Detalle order. An empty Detalle
                ' gives an empty outer list, and only the header values are passed on.
                For Each si As CLS_TiposintegracionDETInfo In EntityObject.Detalle
                    objDetailFieldValues = New List(Of CLS_FieldValues)
                    With si
                        ' cve9 is passed without a field type, while every other detail column
                        ' below is tagged ModEnums.FieldType.Dec4.
                        objDetailFieldValues.Add(New CLS_FieldValues("cve9", .Antiguedad))
                        objDetailFieldValues.Add(New CLS_FieldValues("num2", .Diasdeaguinaldo, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num3", .Diasvacaciones, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num4", .Porcentajeprima, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num5", .Pextras, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num6", .Pextrasdias, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num7", .Factor, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num8", .Cuotafija, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("variable", .Variable, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("Importe_Anual", .Importe_Anual, ModEnums.FieldType.Dec4))
                    End With
                    DetailFieldValuesList.Add(objDetailFieldValues)
                Next
                ' The Integer from InsertinBook is returned unchanged; the summary above describes
                ' it as the inserted object's Id.
                Return Functions.InsertinBook(BookName, objFiedValueList, DetailFieldValuesList, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de .")
            End If
        Catch ex As Exception

            Dim Err = String.Format("CLS_TiposintegracionDAL.Insert: {0}", ex.Message)

            Console.WriteLine(Err)
            Throw New Exception(Err)
        End Try
    End Function

#End Region

#Region "Update Method"

    ''' <summary>
    ''' Builds the same header and detail value lists as Insert and passes them to UpdateinBook,
    ''' together with the entity's Id as the record to change.
    ''' </summary>
    Public Function Update(EntityObject As CLS_TiposintegracionInfo) As Integer

        Try
            If Not EntityObject Is Nothing Then
                Dim obj As CLS_TiposintegracionInfo = CType(EntityObject, CLS_TiposintegracionInfo)
                Dim objFiedValueList As New List(Of CLS_FieldValues)
                'Llena obj header info
                With CType(EntityObject, CLS_TiposintegracionInfo)
                    ' num_doc appears here among the values and is also passed separately as the
                    ' key in the UpdateinBook call.
                    objFiedValueList.Add(New CLS_FieldValues("num_doc", .Id))
                    objFiedValueList.Add(New CLS_FieldValues("txt4", .Descripción))
                    objFiedValueList.Add(New CLS_FieldValues("cve6", .Clave))
                    objFiedValueList.Add(New CLS_FieldValues("cve7", .Tipo))
                    objFiedValueList.Add(New CLS_FieldValues("num1", .CuotaFija))
                    objFiedValueList.Add(New CLS_FieldValues("clave_empresa", .claveempresa))
                    objFiedValueList.Add(New CLS_FieldValues("refunica", .refunica))
                    objFiedValueList.Add(New CLS_FieldValues("INTEGRA", .INTEGRA))
                End With


                Dim DetailFieldValuesList As New List(Of List(Of CLS_FieldValues))
                'Llena el detalle
                Dim objDetailFieldValues As List(Of CLS_FieldValues)
                ' Detail lists are rebuilt from Detalle exactly as in Insert, so a column change
                ' made in one method has to be repeated in the other.
                For Each si As CLS_TiposintegracionDETInfo In EntityObject.Detalle
                    objDetailFieldValues = New List(Of CLS_FieldValues)
                    With si
                        objDetailFieldValues.Add(New CLS_FieldValues("cve9", .Antiguedad))
                        objDetailFieldValues.Add(New CLS_FieldValues("num2", .Diasdeaguinaldo, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num3", .Diasvacaciones, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num4", .Porcentajeprima, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num5", .Pextras, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num6", .Pextrasdias, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num7", .Factor, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("num8", .Cuotafija, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("variable", .Variable, ModEnums.FieldType.Dec4))
                        objDetailFieldValues.Add(New CLS_FieldValues("Importe_Anual", .Importe_Anual, ModEnums.FieldType.Dec4))
                    End With
                    DetailFieldValuesList.Add(objDetailFieldValues)
                Next
                ' obj and EntityObject refer to the same object, so obj.Id is the Id that was also
                ' written into num_doc above.
                Return Functions.UpdateinBook(BookName, objFiedValueList, DetailFieldValuesList, obj.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' Like Insert's check, this exception is caught and rewrapped, reaching the caller
                ' prefixed with "CLS_TiposintegracionDAL.Update: ".
                Throw New Exception("No recibí el parámetro de Tipos De Integracion.")
            End If
        Catch ex As Exception
            ' As in the other methods, only the message text is carried into the new exception
            ' after being printed to the console.
            Dim Err = String.Format("CLS_TiposintegracionDAL.Update: {0}", ex.Message)
            Console.WriteLine(Err)
            Throw New Exception(Err)
        End Try

    End Function


#End Region

End Class
End Namespace
