' Reads, inserts and updates one training-course record of the book named by BookName, made of a
' header row plus any number of detail rows. GetEntityObject resolves the book's header and detail
' table names through the eBOOK library, loads the header row whose num_doc equals the given Id,
' then appends every matching detail row to the entity's detalle list. Insert and Update go the
' other way: they turn the entity's properties into CLS_FieldValues lists, one for the header and
' one per detail row, and pass them to the library's InsertinBook or UpdateinBook. All three
' methods share the same column-to-property mapping, so a column added or renamed must be changed
' in every method.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer
    Public Class CLS_CursosCapacitacion2DAL

#Region " Configurations "

        ''' <summary>
        ''' Key that every method hands to the eBOOK library to find this book, instead of naming
        ''' tables directly.
        ''' </summary>
        Public Const BookName As String = "cursos de capacitacion 2"
        Public Const SubSetName As String = "SubSet-cursos de capacitacion 2"
        ''' <summary>
        ''' GetEntityObject declares locals with these same names, which shadow these constants
        ''' there, so its queries use the names looked up at run time from BookName.
        ''' </summary>
        Public Const HeaderTableName As String = "dbENC30"
        Public Const DetailTableName As String = "dbDET30"

#End Region

#Region " Implemented "

        ''' <summary>
        ''' Returns a new entity even when no header row matches; its properties then keep their
        ''' defaults, and the detail query still runs.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_CursosCapacitacion2Info
            Try
                Dim SQL As String
                Dim dt As DataTable
                Dim dr As DataRow
                ' Both names are looked up through the library with the system connection, so the
                ' SQL below follows whatever tables the book is mapped to.
                Dim HeaderTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim DetailTableName As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Id is formatted straight into the text, so Id 15 gives "Select * from <header
                ' table> where num_doc = 15".
                SQL = String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id)
                dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Dim EntityObject As New CLS_CursosCapacitacion2Info
                ' Only the first returned row is read; any further rows with the same num_doc are
                ' ignored.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    ' IIf evaluates both branches before choosing, and a DBNull header column
                    ' becomes an empty string before assignment to the property.
                    EntityObject.Id = IIf(IsDBNull(dt.Rows(0)("num_doc")), "", dt.Rows(0)("num_doc"))
                    EntityObject.Clave = IIf(IsDBNull(dt.Rows(0)("cve44")), "", dt.Rows(0)("cve44"))
                    EntityObject.Descripcion = IIf(IsDBNull(dt.Rows(0)("txt34")), "", dt.Rows(0)("txt34"))
                    EntityObject.Tipo = IIf(IsDBNull(dt.Rows(0)("cve45")), "", dt.Rows(0)("cve45"))
                    EntityObject.Obligatorio = IIf(IsDBNull(dt.Rows(0)("cve46")), "", dt.Rows(0)("cve46"))
                    EntityObject.Requisitos = IIf(IsDBNull(dt.Rows(0)("txt35")), "", dt.Rows(0)("txt35"))
                    EntityObject.ValorCurricular = IIf(IsDBNull(dt.Rows(0)("txt36")), "", dt.Rows(0)("txt36"))
                    EntityObject.CupoMinimo = IIf(IsDBNull(dt.Rows(0)("num41")), "", dt.Rows(0)("num41"))
                    EntityObject.CupoMaximo = IIf(IsDBNull(dt.Rows(0)("num42")), "", dt.Rows(0)("num42"))
                    EntityObject.Conocimientos = IIf(IsDBNull(dt.Rows(0)("num43")), "", dt.Rows(0)("num43"))
                    EntityObject.Observaciones = IIf(IsDBNull(dt.Rows(0)("txt42")), "", dt.Rows(0)("txt42"))
                    EntityObject.RecursosNecesarios = IIf(IsDBNull(dt.Rows(0)("num44")), "", dt.Rows(0)("num44"))
                End If

                ' The num_doc>0 condition means an Id of 0 or below yields no detail rows, even if
                ' rows with that num_doc exist.
                SQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id)
                dt = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(SQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim detail As New List(Of CLS_CursosCapacitacion2DETInfo)
                Dim detailObj As CLS_CursosCapacitacion2DETInfo
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each dr In dt.Rows
                        detailObj = New CLS_CursosCapacitacion2DETInfo
                        ' In detail rows a DBNull key becomes 0, unlike the empty string used for
                        ' header columns.
                        detailObj.Departamentos = IIf(IsDBNull(dr("cve47")), 0, dr("cve47"))
                        detailObj.Puesto = IIf(IsDBNull(dr("cve48")), 0, dr("cve48"))
                        ' Rows are appended to EntityObject.detalle in the order the query returns
                        ' them.
                        EntityObject.detalle.Add(detailObj)
                    Next
                End If

                Return EntityObject
            Catch ex As Exception
                ' The caught message is prefixed with class and method, written to the console and
                ' rethrown as a new Exception carrying only that text.
                Dim strEx As String = String.Format("CLS_CursosCapacitacion2DAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(strEx)
                Throw New Exception(strEx)
            End Try
        End Function

        ''' <summary>
        ''' Builds the header and detail value lists from the entity and passes them to
        ''' InsertinBook, returning its integer result unchanged.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_CursosCapacitacion2Info) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    Dim o As CLS_CursosCapacitacion2Info = EntityObject
                    'Llenar Información del Encabezado
                    Dim ValuesList As New List(Of CLS_FieldValues)()
                    ' Each header property is paired with its column and a field type (Key, Text
                    ' or Decimal); num_doc is not among them, and the columns match those read in
                    ' GetEntityObject.
                    With EntityObject
                        ValuesList.Add(New CLS_FieldValues("cve44", .Clave, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        ValuesList.Add(New CLS_FieldValues("txt34", .Descripcion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("cve45", .Tipo, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        ValuesList.Add(New CLS_FieldValues("cve46", .Obligatorio, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        ValuesList.Add(New CLS_FieldValues("txt35", .Requisitos, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("txt36", .ValorCurricular, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("num41", .CupoMinimo, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                        ValuesList.Add(New CLS_FieldValues("num42", .CupoMaximo, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                        ValuesList.Add(New CLS_FieldValues("num43", .Conocimientos, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                        ValuesList.Add(New CLS_FieldValues("txt42", .Observaciones, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("num44", .RecursosNecesarios, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                    End With

                    'Saving Detail
                    Dim detailVL As List(Of CLS_FieldValues)
                    ' One inner list per detail entry, each holding cve47 and cve48; an empty
                    ' detalle gives an empty outer list.
                    Dim detailValues As New List(Of List(Of CLS_FieldValues))
                    For Each d As CLS_CursosCapacitacion2DETInfo In EntityObject.detalle
                        detailVL = New List(Of CLS_FieldValues)
                        With d
                            detailVL.Add(New CLS_FieldValues("cve47", .Departamentos, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                            detailVL.Add(New CLS_FieldValues("cve48", .Puesto, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        End With
                        detailValues.Add(detailVL)
                    Next

                    ' The book name, not a table name, is passed, so the library chooses where the
                    ' rows are written.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, ValuesList, detailValues, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    ' Thrown inside the Try, so the Catch below rewraps it and the caller sees
                    ' "CLS_CursosCapacitacion2DAL.Insert: No recibí el parámetro de Cursos
                    ' Capacitacion 2."
                    Throw New Exception("No recibí el parámetro de Cursos Capacitacion 2.")
                End If
            Catch ex As Exception
                ' Same wrapping as in GetEntityObject, with the Insert prefix.
                Dim strEx As String = String.Format("CLS_CursosCapacitacion2DAL.Insert: {0}", ex.Message)
                Console.WriteLine(strEx)
                Throw New Exception(strEx)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same header and detail lists as Insert, then passes them with the entity's Id
        ''' to UpdateinBook, returning its integer result unchanged.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_CursosCapacitacion2Info) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    Dim o As CLS_CursosCapacitacion2Info = EntityObject
                    'Llenar Información del Encabezado
                    Dim ValuesList As New List(Of CLS_FieldValues)
                    ' Field order and types must stay in step with Insert and with the columns
                    ' GetEntityObject reads, or a round trip would drop or misplace values.
                    With EntityObject
                        ValuesList.Add(New CLS_FieldValues("cve44", .Clave, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        ValuesList.Add(New CLS_FieldValues("txt34", .Descripcion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("cve45", .Tipo, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        ValuesList.Add(New CLS_FieldValues("cve46", .Obligatorio, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        ValuesList.Add(New CLS_FieldValues("txt35", .Requisitos, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("txt36", .ValorCurricular, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("num41", .CupoMinimo, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                        ValuesList.Add(New CLS_FieldValues("num42", .CupoMaximo, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                        ValuesList.Add(New CLS_FieldValues("num43", .Conocimientos, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                        ValuesList.Add(New CLS_FieldValues("txt42", .Observaciones, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                        ValuesList.Add(New CLS_FieldValues("num44", .RecursosNecesarios, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Decimal))
                    End With

                    'Saving Detail
                    Dim detailVL As List(Of CLS_FieldValues)
                    ' Every entry in detalle is sent, so the detail list passed here is the full
                    ' set built from the entity, not only the changed rows.
                    Dim detailValues As New List(Of List(Of CLS_FieldValues))
                    For Each d As CLS_CursosCapacitacion2DETInfo In EntityObject.detalle
                        detailVL = New List(Of CLS_FieldValues)
                        With d
                            detailVL.Add(New CLS_FieldValues("cve47", .Departamentos, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                            detailVL.Add(New CLS_FieldValues("cve48", .Puesto, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Key))
                        End With
                        detailValues.Add(detailVL)
                    Next

                    ' o refers to the same object as EntityObject; its Id tells UpdateinBook which
                    ' record to change.
                    Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, ValuesList, detailValues, o.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                Else
                    ' Also caught below, reaching the caller prefixed with
                    ' "CLS_CursosCapacitacion2DAL.Update: ".
                    Throw New Exception("No recibí el parámetro de Cursos Capacitacion 2.")
                End If
            Catch ex As Exception
                Dim strEx As String = String.Format("CLS_CursosCapacitacion2DAL.Update: {0}", ex.Message)
                Console.WriteLine(strEx)
                Throw New Exception(strEx)
            End Try
        End Function

#End Region

    End Class
End Namespace
