' Reads and writes records of the Incapacidades book, which are stored as one header row plus
' detail rows. Each column code is mapped to a property of CLS_IncapacidadesInfo or
' CLS_IncapacidadesDETInfo. GetEntityObject looks up the book's header and detail table names,
' loads the header row and every detail row for one document number, and turns nulls into empty
' strings or zeros. Insert and Update go the other way: they pack the same column codes into
' CLS_FieldValues lists and hand them to Functions.InsertinBook or Functions.UpdateinBook. Each
' method wraps any failure in a new exception whose message starts with the class and method name.
Option Explicit On
Imports System.Data
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
    Public Class CLS_IncapacidadesDAL
#Region "DECLARACION DE CONSTANTES"
        ''' <summary>
        ''' Book name that every method passes to Functions, both to resolve the header and detail
        ''' tables when reading and to target InsertinBook and UpdateinBook when writing.
        ''' </summary>
        Public Const BookName As String = "Incapacidades"
        Public Const SubSetName As String = "SubSet-Incapacidades"
        Public Const HeaderTableName As String = "dbENC101"
        Public Const DetailTableName As String = "dbDET101"
#End Region
#Region "METODOS GET"
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_IncapacidadesInfo
            Dim ClsEO As CLS_IncapacidadesInfo
            Try
                Dim TableName As String
                Dim TableNameDET As String
                Dim strSQL As String
                Dim TableSQL As DataTable
                ' Table names are looked up from BookName on every call, so two lookups run before
                ' the first query.
                TableName = Functions.GetHeaderTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                TableNameDET = Functions.GetDetailTableName(BookName, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                ' Id is formatted straight into the SQL text. Only the first returned header row
                ' is read below, so if several rows share a num_doc the rest are ignored.
                strSQL = String.Format("Select * from {0} where num_doc = {1}", TableName, Id)
                TableSQL = SqlHelper.ExecuteDatatable(strSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                ' The object is created even when no header row matches, so a missing document
                ' yields an instance with default property values rather than Nothing, and the
                ' detail query still runs.
                ClsEO = New CLS_IncapacidadesInfo

                If Not TableSQL Is Nothing AndAlso TableSQL.Rows.Count > 0 Then
                    ' IIf evaluates both branches before choosing, so the row value is always
                    ' read. A DBNull column gives an empty string, which is converted to the
                    ' property's type on assignment, since Option Strict is not turned on here.
                    ClsEO.Id = IIf(IsDBNull(TableSQL.Rows(0)("Num_Doc")) = True, "", TableSQL.Rows(0)("Num_Doc"))
                    ClsEO.ClaveTrabajador = IIf(IsDBNull(TableSQL.Rows(0)("cve149")) = True, "", TableSQL.Rows(0)("cve149"))
                    ClsEO.Paterno = IIf(IsDBNull(TableSQL.Rows(0)("txt197")) = True, "", TableSQL.Rows(0)("txt197"))
                    ClsEO.Materno = IIf(IsDBNull(TableSQL.Rows(0)("txt198")) = True, "", TableSQL.Rows(0)("txt198"))
                    ClsEO.Nombre = IIf(IsDBNull(TableSQL.Rows(0)("txt199")) = True, "", TableSQL.Rows(0)("txt199"))
                    ClsEO.FolioIncapacidad = IIf(IsDBNull(TableSQL.Rows(0)("txt201")) = True, "", TableSQL.Rows(0)("txt201"))
                    ClsEO.FechaInicio = IIf(IsDBNull(TableSQL.Rows(0)("fha200")) = True, "", TableSQL.Rows(0)("fha200"))
                    ClsEO.Duracion = IIf(IsDBNull(TableSQL.Rows(0)("num107")) = True, "", TableSQL.Rows(0)("num107"))
                    ClsEO.TipoIncapacidad = IIf(IsDBNull(TableSQL.Rows(0)("cve150")) = True, "", TableSQL.Rows(0)("cve150"))
                    ClsEO.Clasificacion = IIf(IsDBNull(TableSQL.Rows(0)("cve151")) = True, "", TableSQL.Rows(0)("cve151"))
                    ClsEO.Nota = IIf(IsDBNull(TableSQL.Rows(0)("txt202")) = True, "", TableSQL.Rows(0)("txt202"))
                    ClsEO.FechaFinal = IIf(IsDBNull(TableSQL.Rows(0)("fha325")) = True, "", TableSQL.Rows(0)("fha325"))
                End If

                ' The extra num_doc>0 condition means an Id of zero or less never returns detail
                ' rows, even though the header query has no such filter. For example, Id = 0 can
                ' still load a header row but adds nothing to Detalle.
                strSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", TableNameDET, Id)
                TableSQL = SqlHelper.ExecuteDatatable(strSQL, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)

                Dim ClsEODET As New List(Of CLS_IncapacidadesDETInfo)

                If Not TableSQL Is Nothing AndAlso TableSQL.Rows.Count > 0 Then

                    ' Rows are added in the order the query returns them, and no ORDER BY is
                    ' given, so that order is whatever the database supplies.
                    For Each row As DataRow In TableSQL.Rows
                        Dim itemDet As New CLS_IncapacidadesDETInfo
                        With itemDet
                            ' A null detail text column becomes an empty string, as in the header;
                            ' other null detail columns become 0.
                            .FoliodeIncapacidad = IIf(IsDBNull(row("txt530")) = True, "", row("txt530"))
                            .TipoIncapacidad = IIf(IsDBNull(row("cve267")) = True, 0, row("cve267"))
                            .Clasificacion = IIf(IsDBNull(row("cve268")) = True, 0, row("cve268"))
                            .txt201 = IIf(IsDBNull(row("txt201")) = True, "", row("txt201"))
                            .fha200 = IIf(IsDBNull(row("fha200")) = True, 0, row("fha200"))
                            .fha325 = IIf(IsDBNull(row("fha325")) = True, 0, row("fha325"))
                            .txt202 = IIf(IsDBNull(row("txt202")) = True, "", row("txt202"))
                            .num107 = IIf(IsDBNull(row("num107")) = True, 0, row("num107"))
                        End With
                        ClsEO.Detalle.Add(itemDet)
                    Next
                End If
                Return ClsEO
            Catch ex As Exception
                ' Only the message survives, because the new exception carries no inner exception.
                ' Callers see the text prefixed with the method name but not the original stack
                ' trace, and the message is written to the console first.
                Dim sMessage As String = String.Format("CLS_IncapacidadesDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function
#End Region
#Region "METODOS INSERT,UPDATE Y DELETE"
        ''' <summary>
        ''' Returns whatever integer Functions.InsertinBook reports. The header list omits Num_Doc,
        ''' so this method does not supply the document number.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_IncapacidadesInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject

                        ' Column codes and FieldType tags here match those read in
                        ' GetEntityObject, so a record written here reads back into the same
                        ' properties. Update builds this list in the same order, so changes belong
                        ' in all three methods.
                        Dim ClsFVH As New List(Of CLS_FieldValues)
                        With CType(EntityObject, CLS_IncapacidadesInfo)
                            ClsFVH.Add(New CLS_FieldValues("cve149", .ClaveTrabajador, FieldType.KeyType))
                            ClsFVH.Add(New CLS_FieldValues("txt197", .Paterno, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("txt198", .Materno, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("txt199", .Nombre, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("txt201", .FolioIncapacidad, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("fha200", .FechaInicio, FieldType.DateType))
                            ClsFVH.Add(New CLS_FieldValues("num107", .Duracion, FieldType.FloatType))
                            ClsFVH.Add(New CLS_FieldValues("cve150", .TipoIncapacidad, FieldType.KeyType))
                            ClsFVH.Add(New CLS_FieldValues("cve151", .Clasificacion, FieldType.KeyType))
                            ClsFVH.Add(New CLS_FieldValues("txt202", .Nota, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("fha325", .FechaFinal, FieldType.DateType))
                        End With

                        ' One inner list is built per Detalle item, in Detalle's order. An empty
                        ' Detalle passes an empty outer list to InsertinBook.
                        Dim ClsFVD As New List(Of List(Of CLS_FieldValues))
                        For Each item In EntityObject.Detalle
                            Dim ClsFVDET As New List(Of CLS_FieldValues)
                            With CType(item, CLS_IncapacidadesDETInfo)
                                ClsFVDET.Add(New CLS_FieldValues("txt530", .FoliodeIncapacidad, FieldType.StringType))
                                ClsFVDET.Add(New CLS_FieldValues("cve267", .TipoIncapacidad, FieldType.KeyType))
                                ClsFVDET.Add(New CLS_FieldValues("cve268", .Clasificacion, FieldType.KeyType))
                                ClsFVDET.Add(New CLS_FieldValues("txt201", .txt201, FieldType.StringType))
                                ClsFVDET.Add(New CLS_FieldValues("fha200", .fha200, FieldType.DateType))
                                ClsFVDET.Add(New CLS_FieldValues("fha325", .fha325, FieldType.DateType))
                                ClsFVDET.Add(New CLS_FieldValues("txt202", .txt202, FieldType.StringType))
                                ClsFVDET.Add(New CLS_FieldValues("num107", .num107, FieldType.FloatType))
                            End With
                            ClsFVD.Add(ClsFVDET)
                        Next

                        Return Functions.InsertinBook(BookName, ClsFVH, ClsFVD, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End With
                Else
                    ' This throw is caught by the method's own Catch, so callers get the message
                    ' "CLS_IncapacidadesDAL.Insert: No recibí el parámetro de Incapacidades."
                    Throw New Exception("No recibí el parámetro de Incapacidades.")
                End If
            Catch ex As Exception
                Dim sMessage As String = String.Format("CLS_IncapacidadesDAL.Insert: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function

        ''' <summary>
        ''' Builds the same header and detail field lists as Insert. The difference is that
        ''' EntityObject.Id is passed to Functions.UpdateinBook, and that call's integer result is
        ''' returned.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_IncapacidadesInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject

                        Dim ClsFVH As New List(Of CLS_FieldValues)
                        With CType(EntityObject, CLS_IncapacidadesInfo)
                            ClsFVH.Add(New CLS_FieldValues("cve149", .ClaveTrabajador, FieldType.KeyType))
                            ClsFVH.Add(New CLS_FieldValues("txt197", .Paterno, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("txt198", .Materno, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("txt199", .Nombre, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("txt201", .FolioIncapacidad, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("fha200", .FechaInicio, FieldType.DateType))
                            ClsFVH.Add(New CLS_FieldValues("num107", .Duracion, FieldType.FloatType))
                            ClsFVH.Add(New CLS_FieldValues("cve150", .TipoIncapacidad, FieldType.KeyType))
                            ClsFVH.Add(New CLS_FieldValues("cve151", .Clasificacion, FieldType.KeyType))
                            ClsFVH.Add(New CLS_FieldValues("txt202", .Nota, FieldType.StringType))
                            ClsFVH.Add(New CLS_FieldValues("fha325", .FechaFinal, FieldType.DateType))
                        End With

                        Dim ClsFVD As New List(Of List(Of CLS_FieldValues))
                        For Each item In EntityObject.Detalle
                            Dim ClsFVDET As New List(Of CLS_FieldValues)
                            With CType(item, CLS_IncapacidadesDETInfo)
                                ClsFVDET.Add(New CLS_FieldValues("txt530", .FoliodeIncapacidad, FieldType.StringType))
                                ClsFVDET.Add(New CLS_FieldValues("cve267", .TipoIncapacidad, FieldType.KeyType))
                                ClsFVDET.Add(New CLS_FieldValues("cve268", .Clasificacion, FieldType.KeyType))
                                ClsFVDET.Add(New CLS_FieldValues("txt201", .txt201, FieldType.StringType))
                                ClsFVDET.Add(New CLS_FieldValues("fha200", .fha200, FieldType.DateType))
                                ClsFVDET.Add(New CLS_FieldValues("fha325", .fha325, FieldType.DateType))
                                ClsFVDET.Add(New CLS_FieldValues("txt202", .txt202, FieldType.StringType))
                                ClsFVDET.Add(New CLS_FieldValues("num107", .num107, FieldType.FloatType))
                            End With
                            ClsFVD.Add(ClsFVDET)
                        Next

                        ' Id selects which document is updated and is not among the fields
                        ' written, so the header and detail lists never change num_doc.
                        Return Functions.UpdateinBook(BookName, ClsFVH, ClsFVD, EntityObject.Id, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    End With
                Else
                    ' As in Insert, this throw is caught below and rethrown as
                    ' "CLS_IncapacidadesDAL.Update: No recibí el parámetro de Incapacidades."
                    Throw New Exception("No recibí el parámetro de Incapacidades.")
                End If
            Catch ex As Exception
                Dim sMessage As String = String.Format("CLS_IncapacidadesDAL.Update: {0}", ex.Message)
                Console.WriteLine(sMessage)
                Throw New Exception(sMessage)
            End Try
        End Function

#End Region
    End Class

End Namespace
