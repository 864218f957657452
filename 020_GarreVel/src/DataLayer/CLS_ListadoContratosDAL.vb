' Reads and writes one contract-list record in the eBOOK store. A record has a header row keyed by
' num_doc, holding a worker key and three name columns, plus any number of detail rows, one per
' contract. GetEntityObject resolves the book's header and detail table names from BookName, runs
' two plain SELECTs and copies the columns into a CLS_ListadoContratosInfo and its Detalle list.
' Insert and Update go the other way: they turn the same object into column, value and type lists
' and hand them to the eBOOK insert or update routine. Reading and writing use the same column
' codes, so a record read here can be written back unchanged.
Imports System.Data
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports System.Collections.Generic

Namespace DataLayer
Public Class CLS_ListadoContratosDAL
#Region "Atributos y Propiedades"

    ''' <summary>
    ''' The eBOOK layer looks this book up by this name, and the table lookups, inserts and updates
    ''' in this class all go through it, so changing it moves every read and write to another book.
    ''' </summary>
    Public Const BookName As String = "Listado de Contratos"
    Public Const SubSetName As String = "SubSet-Listado de Contratos"

    Public Const HeaderTableName As String = "dbENC189"
    Public Const DetailTableName As String = "dbDET189"

#End Region
#Region "Métodos Generador"

    Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_ListadoContratosInfo
        Try
            Dim strSQL As String
            ' Both table names are looked up from BookName against the system connection on every
            ' call, so this method follows whatever tables eBOOK maps to the book.
            Dim tableHeader As String = eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim tableDetail As String = eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            ' Id is formatted into the query text as an integer, and only the first matching
            ' header row is read below.
            strSQL = String.Format("Select * from {0} where num_doc = {1}", tableHeader, Id)

            Dim dt As DataTable = DataAccess.SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
            Dim objResult As New EntityObjects.CLS_ListadoContratosInfo

            ' When no header row matches, objResult comes back without any header values copied,
            ' and Id is not set here. Its name properties keep the entity's initial text "0".
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Null columns become empty text, and the Num_Doc value is assigned to Id as
                    ' read.
                    objResult.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                    objResult.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve237")), "", dt.Rows(0)("cve237"))
                    objResult.Nombre = IIf(IsDBNull(dt.Rows(0)("txt478")), "", dt.Rows(0)("txt478"))
                    objResult.ApellidoPaterno = IIf(IsDBNull(dt.Rows(0)("txt479")), "", dt.Rows(0)("txt479"))
                    objResult.ApellidoMaterno = IIf(IsDBNull(dt.Rows(0)("txt480")), "", dt.Rows(0)("txt480"))
                End If
            End If

            ' The num_doc>0 test means an Id of 0 or below never returns detail rows. With Id = 0,
            ' the header query can still match num_doc = 0, but this query yields nothing.
            strSQL = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", tableDetail, Id)
            dt = DataAccess.SqlHelper.ExecuteDatatable(strSQL, [GLOBAL].CONFIG.SystemConnectionString)
            Dim ListDet As New List(Of EntityObjects.CLS_ListadoContratosDETInfo)
            Dim insert As EntityObjects.CLS_ListadoContratosDETInfo
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    For Each dr As DataRow In dt.Rows
                        insert = New EntityObjects.CLS_ListadoContratosDETInfo
                        ' Null text columns here fall back to empty text, like the header fields;
                        ' null numeric columns fall back to 0.
                        insert.ClavedeContrato = IIf(IsDBNull(dr.Item("txt485")), "", dr.Item("txt485"))
                        insert.Descripcion = IIf(IsDBNull(dr.Item("txt482")), "", dr.Item("txt482"))
                        insert.FechaInicial = IIf(IsDBNull(dr.Item("fha481")), Nothing, dr.Item("fha481"))
                        insert.Duracion = IIf(IsDBNull(dr.Item("num268")), 0, dr.Item("num268"))
                        insert.FindeContrato = IIf(IsDBNull(dr.Item("fha483")), Nothing, dr.Item("fha483"))
                        insert.TipodeContrato = IIf(IsDBNull(dr.Item("txt486")), "", dr.Item("txt486"))
                        insert.Contrato = IIf(IsDBNull(dr.Item("num269")), 0, dr.Item("num269"))
                        ' Rows are appended in whatever order the database returns them, because
                        ' the query has no ORDER BY.
                        objResult.Detalle.Add(insert)
                    Next
                End If
            End If
            Return objResult
        Catch ex As Exception
            ' Any failure in either query or in a column conversion lands here. The message gets
            ' the class and method prefix, is written to the console and is rethrown as a plain
            ' Exception that carries only that text.
            Dim msg As String = String.Format("CLS_ListadoContratosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Insert(EntityObject As EntityObjects.CLS_ListadoContratosInfo) As Integer
        Try
            ' A Nothing argument throws below, and this method's own handler catches that
            ' exception. The caller therefore sees "CLS_ListadoContratosDAL.Insert: No recibí un
            ' parámetro valido para ListadoContratos."
            If EntityObject IsNot Nothing Then
                With EntityObject

                    Dim lstHeader As New List(Of Common.DataLayer.CLS_FieldValues)
                    With CType(EntityObject, EntityObjects.CLS_ListadoContratosInfo)
                        ' Each entry pairs a column code with its value and a FieldType. These
                        ' codes mirror the ones read in GetEntityObject, so adding a field means
                        ' changing all three methods.
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("cve237", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.PickListOREntity))
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("txt478", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("txt479", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("txt480", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                    End With

                    Dim lstDetails As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                    Dim detInsert As List(Of Common.DataLayer.CLS_FieldValues)
                    ' One column list is built per contract in Detalle, in the same order. An
                    ' empty Detalle passes an empty detail list.
                    For Each det As EntityObjects.CLS_ListadoContratosDETInfo In EntityObject.Detalle

                        detInsert = New List(Of Common.DataLayer.CLS_FieldValues)
                        With det

                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("txt485", .ClavedeContrato, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("txt482", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("fha481", .FechaInicial, eBOOK.DataLayer.ModEnums.FieldType.DateOnly))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("num268", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("fha483", .FindeContrato, eBOOK.DataLayer.ModEnums.FieldType.DateOnly))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("txt486", .TipodeContrato, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("num269", .Contrato, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                        End With
                        lstDetails.Add(detInsert)
                    Next

                    ' The number returned by the eBOOK insert routine is passed back to the caller
                    ' unchanged.
                    Return eBOOK.DataLayer.Functions.InsertinBook(BookName, lstHeader, lstDetails, [GLOBAL].CONFIG.SystemConnectionString)
                End With

            Else
                Throw New Exception("No recibí un parámetro valido para ListadoContratos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ListadoContratosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    Public Function Update(EntityObject As EntityObjects.CLS_ListadoContratosInfo) As Integer
        Try
            ' A Nothing argument is handled the same way as in Insert, and the thrown message is
            ' rewrapped with the Update prefix.
            If EntityObject IsNot Nothing Then
                With EntityObject

                    Dim lstHeader As New List(Of Common.DataLayer.CLS_FieldValues)
                    With CType(EntityObject, EntityObjects.CLS_ListadoContratosInfo)
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("cve237", .ClaveTrabajador, eBOOK.DataLayer.ModEnums.FieldType.PickListOREntity))
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("txt478", .Nombre, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("txt479", .ApellidoPaterno, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                        lstHeader.Add(New Common.DataLayer.CLS_FieldValues("txt480", .ApellidoMaterno, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                    End With

                    Dim lstDetails As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                    Dim detInsert As List(Of Common.DataLayer.CLS_FieldValues)
                    ' Detail lists are built exactly as in Insert, so both loops must be kept in
                    ' step when columns change.
                    For Each det As EntityObjects.CLS_ListadoContratosDETInfo In EntityObject.Detalle

                        detInsert = New List(Of Common.DataLayer.CLS_FieldValues)
                        With det

                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("txt485", .ClavedeContrato, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("txt482", .Descripcion, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("fha481", .FechaInicial, eBOOK.DataLayer.ModEnums.FieldType.DateOnly))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("num268", .Duracion, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("fha483", .FindeContrato, eBOOK.DataLayer.ModEnums.FieldType.DateOnly))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("txt486", .TipodeContrato, eBOOK.DataLayer.ModEnums.FieldType.SingleText))
                            detInsert.Add(New Common.DataLayer.CLS_FieldValues("num269", .Contrato, eBOOK.DataLayer.ModEnums.FieldType.Numeric))
                        End With
                        lstDetails.Add(detInsert)
                    Next

                    ' EntityObject.Id is passed to the eBOOK update routine as the record key.
                    ' Insert sends no key at all.
                    Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, lstHeader, lstDetails, EntityObject.Id, [GLOBAL].CONFIG.SystemConnectionString)
                End With

            Else
                Throw New Exception("No recibí un parámetro valido para ListadoContratos.")
            End If
        Catch ex As Exception
            Dim msg As String = String.Format("CLS_ListadoContratosDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

#End Region

End Class
End Namespace
