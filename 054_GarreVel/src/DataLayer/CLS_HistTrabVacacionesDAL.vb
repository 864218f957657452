' Loads and saves a worker vacation-history record kept in an eBOOK book as a single header row
' per document, with no detail rows. GetEntityObject looks up the header table from BookName,
' reads the row for the given document number and copies eight columns into the entity. Insert and
' Update turn seven of those properties into a field/value list and pass it to the shared eBOOK
' functions, with Nothing for the detail part. The column names written by Insert and Update must
' match the ones GetEntityObject reads, so that a saved record loads back into the same
' properties.
Namespace DataLayer
Public Class CLS_HistTrabVacacionesDAL

    ' Nombre del libro y tablas
    Public Const BookName As String = "Hist Trab Vacaciones"
    ''' <summary>
    ''' SubSetName expands to "SubSet-Hist Trab Vacaciones"; the query below takes its table name
    ''' from BookName at run time, not from HeaderTableName.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    Public Const HeaderTableName As String = "dbENC124"
    Public Const DetailTableName As String = "dbDET124"

    Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_HistTrabVacacionesInfo
        Try
            ' Declarciones necesarias
            Dim NomTbEnc As String
            Dim datos As DataTable
            Dim EntityInfo As GarreVel.EntityObjects.CLS_HistTrabVacacionesInfo
            ' Only the header table name is looked up, because this class reads and writes no
            ' detail rows.
            NomTbEnc = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Id is an Integer, so the query text holds only a number; if several rows match, only
            ' the first is read.
            datos = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", NomTbEnc, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' The entity is created before the lookup, so an unknown document number returns an
            ' entity with default values rather than Nothing.
            EntityInfo = New GarreVel.EntityObjects.CLS_HistTrabVacacionesInfo
            If Not datos Is Nothing Then
                If datos.Rows.Count > 0 Then
                    ' Every column, including the date fha301 and the numbers num131 and num132,
                    ' falls back to an empty string when null; IIf evaluates both branches, which
                    ' is harmless because reading a column has no side effect.
                    EntityInfo.Id = IIf(IsDBNull(datos.Rows(0)("Num_Doc")) = True, "", datos.Rows(0)("Num_Doc"))
                    EntityInfo.ClavedeTrabajador = IIf(IsDBNull(datos.Rows(0)("cve179")) = True, "", datos.Rows(0)("cve179"))
                    EntityInfo.FechaInicial = IIf(IsDBNull(datos.Rows(0)("fha301")) = True, "", datos.Rows(0)("fha301"))
                    EntityInfo.Duracion = IIf(IsDBNull(datos.Rows(0)("num131")) = True, "", datos.Rows(0)("num131"))
                    EntityInfo.Prima = IIf(IsDBNull(datos.Rows(0)("num132")) = True, "", datos.Rows(0)("num132"))
                    ' D1 and D2 map to txt302 and txt303, and the write methods use the same
                    ' pairing.
                    EntityInfo.D1 = IIf(IsDBNull(datos.Rows(0)("txt302")) = True, "", datos.Rows(0)("txt302"))
                    EntityInfo.D2 = IIf(IsDBNull(datos.Rows(0)("txt303")) = True, "", datos.Rows(0)("txt303"))
                    EntityInfo.VacAlantadas = IIf(IsDBNull(datos.Rows(0)("txt304")) = True, "", datos.Rows(0)("txt304"))
                End If
            End If
            Return EntityInfo
        Catch ex As Exception
            ' Mandar a imprimir a la consola
            Dim msg As String
            ' Errors are written to the console and rethrown as a plain Exception prefixed with
            ' "CLS_HistTrabVacacionesDAL.GetEntityObject: ", so callers do not get the original
            ' exception type.
            msg = String.Format("CLS_HistTrabVacacionesDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns; Id is not among the fields sent.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As GarreVel.EntityObjects.CLS_HistTrabVacacionesInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' Crear Campos Encabezado
                Dim ListadoCamposEnc As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                With EntityObject
                    ' Información Requerida
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve179", .ClavedeTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    ' Field types follow the column prefixes (fha as Fecha, num as Importe, txt as
                    ' Texto), while the key cve179 uses Text, a different member of the same enum.
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha301", .FechaInicial, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num131", .Duracion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Importe))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num132", .Prima, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Importe))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt302", .D1, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt303", .D2, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    ' The call below passes Nothing for the detail lists because this book has no
                    ' detail rows, unlike the shift history, which always sends a list.
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt304", .VacAlantadas, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                End With

                ' Se inserta el nuevo registro
                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, ListadoCamposEnc, Nothing, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' Thrown inside the Try, so it reaches the Catch and comes out as
                ' "CLS_HistTrabVacacionesDAL.Insert: No recibí el parámetro de Hist. Trab.
                ' Vacaciones."
                Throw New Exception("No recibí el parámetro de Hist. Trab. Vacaciones.")
            End If
        Catch ex As Exception
            ' Mandar a imprimir a la consola
            Dim msg As String
            msg = String.Format("CLS_HistTrabVacacionesDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same seven fields as Insert and passes EntityObject.Id to UpdateinBook to pick
    ''' the document; when a column is added, Insert, Update and GetEntityObject all need the
    ''' change.
    ''' </summary>
    Public Function Update(ByVal EntityObject As GarreVel.EntityObjects.CLS_HistTrabVacacionesInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' Crear Campos Encabezado
                Dim ListadoCamposEnc As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                With EntityObject
                    ' Información Requerida
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve179", .ClavedeTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha301", .FechaInicial, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num131", .Duracion, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Importe))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("num132", .Prima, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Importe))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt302", .D1, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt303", .D2, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("txt304", .VacAlantadas, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                End With

                ' Se actualiza el registro
                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, ListadoCamposEnc, Nothing, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí el parámetro de Hist. Trab. Vacaciones.")
            End If
        Catch ex As Exception
            ' Mandar a imprimir a la consola
            Dim msg As String
            ' A null argument comes out of this wrapping as "CLS_HistTrabVacacionesDAL.Update: No
            ' recibí el parámetro de Hist. Trab. Vacaciones."
            msg = String.Format("CLS_HistTrabVacacionesDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
