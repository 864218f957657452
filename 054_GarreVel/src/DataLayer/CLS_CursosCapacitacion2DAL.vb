' Loads, inserts and updates one "cursos de capacitacion 2" record, which is a header row plus a
' list of detail rows. GetEntityObject asks the eBOOK helper for the header and detail table names
' by BookName, queries both by num_doc, and copies the columns into a CLS_CursosCapacitacion2Info
' and its detalle list. Insert and Update build the same column/value/type list for the header and
' one such list per detail row, then pass them with BookName to InsertinBook or UpdateinBook.
' Every method uses CONFIG.SystemConnectionString, and on any failure it writes a prefixed message
' to the console and throws a new Exception carrying it.
Imports System
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    Public Class CLS_CursosCapacitacion2DAL
        Public Const BookName As String = "cursos de capacitacion 2"
        ''' <summary>
        ''' Evaluates to "SubSet-cursos de capacitacion 2".
        ''' </summary>
        Public Const SubSetName As String = "SubSet-" & BookName
        Public Const HeaderTableName As String = "dbENC30"
        Public Const DetailTableName As String = "dbDET30"

        ''' <summary>
        ''' Always returns an entity when the queries succeed: if no header row matches Id, the
        ''' fields keep their defaults, and the detail query still runs and may still add rows.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_CursosCapacitacion2Info
            Try
                ' Table names are looked up on every call through BookName, so each read costs two
                ' extra lookups before the data queries.
                Dim qHeaderT As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim qDetailT As String = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
                Dim FieldList As String = "*"
                ' Id is formatted straight into the SQL text; for Id = 15 this gives "Select *
                ' from <header table> where num_doc = 15".
                Dim Query As String = String.Format("Select {0} from {1} where num_doc = {2}", FieldList, qHeaderT, Id)
                Dim header As DataTable = SqlHelper.ExecuteDatatable(Query, CONFIG.SystemConnectionString)
                Dim Entity As New CLS_CursosCapacitacion2Info
                If Not header Is Nothing Then
                    ' Only the first row is read; any further rows with the same num_doc are
                    ' ignored.
                    If header.Rows.Count > 0 Then
                        ' IIf evaluates both branches, so the column is read even when it is null;
                        ' null becomes "" and any other value is assigned to the property as an
                        ' Object.
                        Entity.Id = IIf(IsDBNull(header.Rows(0)("num_doc")), "", header.Rows(0)("num_doc"))
                        Entity.Clave = IIf(IsDBNull(header.Rows(0)("cve44")), "", header.Rows(0)("cve44"))
                        Entity.Descripcion = IIf(IsDBNull(header.Rows(0)("txt34")), "", header.Rows(0)("txt34"))
                        Entity.Tipo = IIf(IsDBNull(header.Rows(0)("cve45")), "", header.Rows(0)("cve45"))
                        Entity.Obligatorio = IIf(IsDBNull(header.Rows(0)("cve46")), "", header.Rows(0)("cve46"))
                        Entity.Requisitos = IIf(IsDBNull(header.Rows(0)("txt35")), "", header.Rows(0)("txt35"))
                        Entity.ValorCurricular = IIf(IsDBNull(header.Rows(0)("txt36")), "", header.Rows(0)("txt36"))
                        Entity.CupoMinimo = IIf(IsDBNull(header.Rows(0)("num41")), "", header.Rows(0)("num41"))
                        Entity.CupoMaximo = IIf(IsDBNull(header.Rows(0)("num42")), "", header.Rows(0)("num42"))
                        Entity.Conocimientos = IIf(IsDBNull(header.Rows(0)("num43")), "", header.Rows(0)("num43"))
                        Entity.Observaciones = IIf(IsDBNull(header.Rows(0)("txt42")), "", header.Rows(0)("txt42"))
                        Entity.RecursosNecesarios = IIf(IsDBNull(header.Rows(0)("num44")), "", header.Rows(0)("num44"))
                    End If
                End If
                ' The num_doc>0 condition means an Id of 0 or below never yields detail rows; for
                ' Id = 0, 0>0 is false and the result is empty.
                Dim QueryB As String = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", qDetailT, Id)
                Dim BodyTable As DataTable = SqlHelper.ExecuteDatatable(QueryB, CONFIG.SystemConnectionString)
                Dim ListDet As New List(Of CLS_CursosCapacitacion2DETInfo)
                If Not BodyTable Is Nothing Then
                    If BodyTable.Rows.Count > 0 Then
                        For Each row As DataRow In BodyTable.Rows
                            Dim d As New CLS_CursosCapacitacion2DETInfo
                            ' Null detail columns fall back to 0, unlike header columns, which
                            ' fall back to "".
                            d.Departamentos = IIf(IsDBNull(row("cve47")), 0, row("cve47"))
                            d.Puesto = IIf(IsDBNull(row("cve48")), 0, row("cve48"))
                            ' Rows are appended in the order the query returns them, after any
                            ' items detalle already holds on the new entity.
                            Entity.detalle.Add(d)
                        Next
                    End If
                End If
                Return Entity
            Catch ex As Exception
                ' Only ex.Message is carried into the new exception, so callers see the method
                ' prefix and text but not the original exception object.
                Dim msg As String = String.Format("CLS_CursosCapacitacion2DAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns; num_doc is not in the field list, so the record
        ''' number is not taken from EntityObject.Id.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_CursosCapacitacion2Info) As Integer
            Try
                ' This throw is inside the Try, so callers receive it with the prefix:
                ' "CLS_CursosCapacitacion2DAL.Insert: No recibí el parámetro de Cursos
                ' Capacitacion 2.".
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Cursos Capacitacion 2.")
                Dim FieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    ' Column names and types must stay matched with the reads in GetEntityObject
                    ' and the list in Update; a field added to one of the three must be added to
                    ' all of them.
                    FieldValues.Add(New CLS_FieldValues("cve44", .Clave, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    FieldValues.Add(New CLS_FieldValues("txt34", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("cve45", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    FieldValues.Add(New CLS_FieldValues("cve46", .Obligatorio, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    FieldValues.Add(New CLS_FieldValues("txt35", .Requisitos, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("txt36", .ValorCurricular, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("num41", .CupoMinimo, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                    FieldValues.Add(New CLS_FieldValues("num42", .CupoMaximo, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                    FieldValues.Add(New CLS_FieldValues("num43", .Conocimientos, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                    FieldValues.Add(New CLS_FieldValues("txt42", .Observaciones, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("num44", .RecursosNecesarios, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                End With
                ' One inner list per detail item, in detalle order; an empty detalle sends an
                ' empty outer list.
                Dim DetailValues As New List(Of List(Of CLS_FieldValues))
                For Each det In EntityObject.detalle
                    Dim fv As New List(Of CLS_FieldValues)
                    With det
                        ' Both detail columns are sent as eBOOKText, although GetEntityObject
                        ' reads them back with a numeric 0 default when null.
                        fv.Add(New CLS_FieldValues("cve47", .Departamentos, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                        fv.Add(New CLS_FieldValues("cve48", .Puesto, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    End With
                    DetailValues.Add(fv)
                Next
                Return eBOOK.DataLayer.Functions.InsertinBook(BookName, FieldValues, DetailValues, CONFIG.SystemConnectionString)
            Catch ex As Exception
                Dim msg As String = String.Format("CLS_CursosCapacitacion2DAL.Insert: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same header and detail lists as Insert and also passes EntityObject.Id, so Id
        ''' must be set to the target num_doc before the call.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_CursosCapacitacion2Info) As Integer
            Try
                If EntityObject Is Nothing Then Throw New Exception("No recibí el parámetro de Cursos Capacitacion 2.")
                Dim FieldValues As New List(Of CLS_FieldValues)
                With EntityObject
                    FieldValues.Add(New CLS_FieldValues("cve44", .Clave, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    FieldValues.Add(New CLS_FieldValues("txt34", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("cve45", .Tipo, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    FieldValues.Add(New CLS_FieldValues("cve46", .Obligatorio, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    FieldValues.Add(New CLS_FieldValues("txt35", .Requisitos, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("txt36", .ValorCurricular, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("num41", .CupoMinimo, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                    FieldValues.Add(New CLS_FieldValues("num42", .CupoMaximo, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                    FieldValues.Add(New CLS_FieldValues("num43", .Conocimientos, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                    FieldValues.Add(New CLS_FieldValues("txt42", .Observaciones, eBOOK.DataLayer.ModEnums.FieldType.eBOOKExtText))
                    FieldValues.Add(New CLS_FieldValues("num44", .RecursosNecesarios, eBOOK.DataLayer.ModEnums.FieldType.eBOOKNumber))
                End With
                ' The full current detalle list is sent, not only the items that changed.
                Dim DetailValues As New List(Of List(Of CLS_FieldValues))
                For Each det In EntityObject.detalle
                    Dim fv As New List(Of CLS_FieldValues)
                    With det
                        fv.Add(New CLS_FieldValues("cve47", .Departamentos, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                        fv.Add(New CLS_FieldValues("cve48", .Puesto, eBOOK.DataLayer.ModEnums.FieldType.eBOOKText))
                    End With
                    DetailValues.Add(fv)
                Next
                ' EntityObject.Id names the record to update; the Integer returned is
                ' UpdateinBook's result, passed through unchanged.
                Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, FieldValues, DetailValues, EntityObject.Id, CONFIG.SystemConnectionString)
            Catch ex As Exception
                ' Same wrapping as in Insert: a null EntityObject arrives at the caller as
                ' "CLS_CursosCapacitacion2DAL.Update: No recibí el parámetro de Cursos
                ' Capacitacion 2.".
                Dim msg As String = String.Format("CLS_CursosCapacitacion2DAL.Update: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

    End Class

End Namespace
