' Loads and saves a shift-history record kept in an eBOOK book, with one header row per document
' and any number of detail rows, both keyed by num_doc. GetEntityObject looks up the header and
' detail table names from BookName at run time. It then reads the header row for the given
' document number, and every matching detail row, into the entity's Detalle list. Insert and
' Update go the other way: they turn the entity into field/value lists (one for the header and one
' per detail row) and pass them with BookName to the shared eBOOK functions. All three methods use
' the same column names, so a record written here reads back through GetEntityObject into the same
' properties.
Namespace DataLayer
Public Class CLS_HistTrabTurnosDAL
    ' Nombre del libro y tablas
    Public Const BookName As String = "Hist Trab Turnos"
    ''' <summary>
    ''' SubSetName expands to "SubSet-Hist Trab Turnos"; the queries in this class take their table
    ''' names from BookName at run time, not from HeaderTableName or DetailTableName.
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    Public Const HeaderTableName As String = "dbENC203"
    Public Const DetailTableName As String = "dbDET203"

    Public Function GetEntityObject(ByVal Id As Integer) As GarreVel.EntityObjects.CLS_HistTrabTurnosInfo
        Try
            ' Declarciones necesarias
            Dim NomTbEnc As String
            Dim NomTbDet As String
            Dim datos As DataTable
            Dim EntityInfo As GarreVel.EntityObjects.CLS_HistTrabTurnosInfo
            ' Both table names are looked up by BookName on every call, in two separate lookups,
            ' before any data is read.
            NomTbEnc = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            NomTbDet = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' Id is an Integer, so the formatted query text holds only a number; if several header
            ' rows match, only the first one is read.
            datos = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", NomTbEnc, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            ' The entity is created before the lookup, so a document number with no header row
            ' returns an empty entity rather than Nothing, and the return value alone does not
            ' tell a missing record from an empty one.
            EntityInfo = New GarreVel.EntityObjects.CLS_HistTrabTurnosInfo
            If Not datos Is Nothing Then
                If datos.Rows.Count > 0 Then
                    ' A null column falls back to an empty string; IIf evaluates both branches
                    ' before choosing, which is harmless here because reading a column has no side
                    ' effect.
                    EntityInfo.Id = IIf(IsDBNull(datos.Rows(0)("Num_Doc")) = True, "", datos.Rows(0)("Num_Doc"))
                    EntityInfo.ClaveTrabajador = IIf(IsDBNull(datos.Rows(0)("cve353")) = True, "", datos.Rows(0)("cve353"))
                End If
            End If
            ' The detail query runs even when no header row was found; the extra num_doc>0
            ' condition means an Id of zero or below returns no detail rows, so Id = 0 gives an
            ' empty Detalle.
            datos = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", NomTbDet, Id), LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim Lst As New List(Of GarreVel.EntityObjects.CLS_HistTrabTurnosDETInfo)
            Dim EntDetail As GarreVel.EntityObjects.CLS_HistTrabTurnosDETInfo
            If Not datos Is Nothing Then
                If datos.Rows.Count > 0 Then
                    For Each dr As DataRow In datos.Rows
                        EntDetail = New GarreVel.EntityObjects.CLS_HistTrabTurnosDETInfo
                        ' Null dates and shift keys in a detail row default to 0, while the header
                        ' fields above default to an empty string.
                        EntDetail.FechaInicio = IIf(IsDBNull(dr("fha584")) = True, 0, dr("fha584"))
                        EntDetail.FechaFin = IIf(IsDBNull(dr("fha585")) = True, 0, dr("fha585"))
                        EntDetail.ClaveTurno = IIf(IsDBNull(dr("cve354")) = True, 0, dr("cve354"))
                        ' Rows are appended to the entity's own Detalle list in the order the
                        ' query returns them; the query has no ORDER BY, so that order is whatever
                        ' the database yields.
                        EntityInfo.Detalle.Add(EntDetail)
                    Next
                End If
            End If
            Return EntityInfo
        Catch ex As Exception
            ' Mandar a imprimir a la consola
            Dim msg As String
            ' Every failure, including those from the table-name lookups, is reported with the
            ' class and method name in front, e.g. "CLS_HistTrabTurnosDAL.GetEntityObject:
            ' <original message>".
            msg = String.Format("CLS_HistTrabTurnosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            ' The rethrown exception is a plain Exception that carries only this message, so
            ' callers cannot catch it by the original exception type.
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever InsertinBook returns; the header carries only the worker key cve353, and Id
    ''' is not among the fields sent.
    ''' </summary>
    Public Function Insert(ByVal EntityObject As GarreVel.EntityObjects.CLS_HistTrabTurnosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' Crear Campos Encabezado
                Dim ListadoCamposEnc As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                With EntityObject
                    ' Información Requerida
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve353", .ClaveTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                End With

                ' Crear Campos Detalle
                Dim ListadoCamposDet As New List(Of List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues))
                ' Each detail becomes its own field list, so N detail rows give N inner lists in
                ' the same order as Detalle; an empty Detalle sends an empty outer list, not
                ' Nothing.
                For Each DET As GarreVel.EntityObjects.CLS_HistTrabTurnosDETInfo In EntityObject.Detalle
                    Dim detList As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With DET
                        ' These column names and types must stay in step with the ones
                        ' GetEntityObject reads, or saved rows will not load back into the same
                        ' properties.
                        detList.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha584", .FechaInicio, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        detList.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha585", .FechaFin, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        detList.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve354", .ClaveTurno, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    End With
                    ListadoCamposDet.Add(detList)
                Next

                ' Se inserta el nuevo registro
                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, ListadoCamposEnc, ListadoCamposDet, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                ' Thrown inside the Try, so it is caught below and rethrown with the prefix:
                ' "CLS_HistTrabTurnosDAL.Insert: No recibí un parámetro valido para
                ' HistTrabTurnos."
                Throw New Exception("No recibí un parámetro valido para HistTrabTurnos.")
            End If
        Catch ex As Exception
            ' Mandar a imprimir a la consola
            Dim msg As String
            msg = String.Format("CLS_HistTrabTurnosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail lists as Insert and passes EntityObject.Id so UpdateinBook
    ''' can find the document; when a column is added, both builders and GetEntityObject need the
    ''' same change.
    ''' </summary>
    Public Function Update(ByVal EntityObject As GarreVel.EntityObjects.CLS_HistTrabTurnosInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' Crear Campos Encabezado
                Dim ListadoCamposEnc As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                With EntityObject
                    ' Información Requerida
                    ListadoCamposEnc.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve353", .ClaveTrabajador, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                End With

                ' Crear Campos Detalle
                Dim ListadoCamposDet As New List(Of List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues))
                ' Every item in Detalle is converted and sent, with no check on whether it
                ' changed.
                For Each DET As GarreVel.EntityObjects.CLS_HistTrabTurnosDETInfo In EntityObject.Detalle
                    Dim detList As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With DET
                        detList.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha584", .FechaInicio, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        detList.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("fha585", .FechaFin, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        detList.Add(New LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues("cve354", .ClaveTurno, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Text))
                    End With
                    ListadoCamposDet.Add(detList)
                Next

                ' Se actualiza el registro
                Return LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(BookName, ListadoCamposEnc, ListadoCamposDet, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para HistTrabTurnos.")
            End If
        Catch ex As Exception
            ' Mandar a imprimir a la consola
            Dim msg As String
            ' A null argument comes out of this wrapping as "CLS_HistTrabTurnosDAL.Update: No
            ' recibí un parámetro valido para HistTrabTurnos."
            msg = String.Format("CLS_HistTrabTurnosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
