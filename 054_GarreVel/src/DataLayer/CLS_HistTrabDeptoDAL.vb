' Loads, inserts and updates documents kept in a book-based store as one header row plus any
' number of detail rows. GetEntityObject reads the header by document number, then reads the
' matching detail rows into the entity's Detalle list. Insert and Update turn the same entity back
' into column/value lists and pass them to the shared book functions. Each property is bound to
' one column code for both reading and writing, so those codes must stay in step across all three
' methods. Every method rethrows a failure as a new exception whose message starts with the class
' and method name.
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports GarreVel.EntityObjects

Namespace DataLayer

Public Class CLS_HistTrabDeptoDAL
    ''' <summary>
    ''' BookName is the key passed to the book functions for resolving table names and for inserting
    ''' and updating records.
    ''' </summary>
    Public Const BookName As String = "Hist Trab Depto"
    Public Const SubSetName As String = "SubSet-Hist Trab Depto"
    Public Const HeaderTableName As String = "dbENC123"
    Public Const DetailTableName As String = "dbDET123"

    Public Function GetEntityObject(Id As Integer) As CLS_HistTrabDeptoInfo
        Try
            ' Physical table names are resolved at run time from the book name through the system
            ' connection, so the queries follow whatever tables the book is mapped to.
            Dim sHeaderTableName = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim sDetailTableName = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

            ' The header is looked up by document number; for example, Id 5 gives "... where
            ' num_doc = 5". Only the first returned row is read.
            Dim dtData = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", sHeaderTableName, Id), CONFIG.SystemConnectionString)

            Dim oEntityObject As New CLS_HistTrabDeptoInfo

            ' When no header row matches, the entity keeps its default values, but the detail
            ' query below still runs.
            If Not dtData Is Nothing AndAlso dtData.Rows.Count > 0 Then
                With oEntityObject
                    ' A null header column becomes an empty string, which is then converted to the
                    ' property's type on assignment.
                    .Id = IIf(IsDBNull(dtData.Rows(0).Item("Num_Doc")), "", dtData.Rows(0).Item("Num_Doc"))
                    .ClaveDepto = IIf(IsDBNull(dtData.Rows(0).Item("txt297")), "", dtData.Rows(0).Item("txt297"))
                    .FechaIngreso = IIf(IsDBNull(dtData.Rows(0).Item("fha298")), "", dtData.Rows(0).Item("fha298"))
                    .FechaFinContrato = IIf(IsDBNull(dtData.Rows(0).Item("fha299")), "", dtData.Rows(0).Item("fha299"))
                    .Movimiento = IIf(IsDBNull(dtData.Rows(0).Item("txt300")), "", dtData.Rows(0).Item("txt300"))
                    .ClaveDeTrabajador = IIf(IsDBNull(dtData.Rows(0).Item("cve178")), "", dtData.Rows(0).Item("cve178"))
                    .ClaveEmpresa = IIf(IsDBNull(dtData.Rows(0).Item("clave_empresa")), "", dtData.Rows(0).Item("clave_empresa"))
                End With
            End If

            ' Because of the num_doc>0 condition, an Id of 0 or below returns no detail rows. For
            ' example, Id 0 leaves Detalle empty even if rows with num_doc 0 exist.
            dtData = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", sDetailTableName, Id), CONFIG.SystemConnectionString)

            Dim oDetails As New List(Of CLS_HistTrabDeptoDETInfo)

            Dim oDetail As CLS_HistTrabDeptoDETInfo
            If dtData IsNot Nothing AndAlso dtData.Rows.Count > 0 Then
                For Each row As DataRow In dtData.Rows
                    oDetail = New CLS_HistTrabDeptoDETInfo
                    ' A null detail column defaults to 0 here, not to the empty string used for
                    ' header columns.
                    oDetail.FechaIngreso = IIf(IsDBNull(row("fha524")), 0, row("fha524"))
                    oDetail.FechaFinContrato = IIf(IsDBNull(row("fha525")), 0, row("fha525"))
                    oDetail.ClaveDepto = IIf(IsDBNull(row("cve263")), 0, row("cve263"))
                    oDetail.Movimiento = IIf(IsDBNull(row("cve264")), 0, row("cve264"))
                    oDetail.MotivoDeCambio = IIf(IsDBNull(row("txt583")), 0, row("txt583"))
                    oDetail.Descripcion = IIf(IsDBNull(row("descripcion")), 0, row("descripcion"))
                    ' Details are appended to the entity's own Detalle list, in the order the
                    ' query returns the rows.
                    oEntityObject.Detalle.Add(oDetail)
                Next
            End If

            Return oEntityObject
        Catch ex As Exception
            ' Only the message text is carried into the rethrown exception, and the original
            ' exception is not attached to it.
            Dim sMsg = String.Format("CLS_HistTrabDeptoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    Public Function Insert(ByVal EntityObject As CLS_HistTrabDeptoInfo) As Integer
        Try
            ' A missing entity goes through the same catch block, so the caller sees this message
            ' prefixed with the method name.
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para HistTrabDepto.")
            Dim HeaderFieldValues As New List(Of CLS_FieldValues)
            With EntityObject
                ' An entry without a field type takes the CLS_FieldValues default. Date columns
                ' use cDate and key columns use cAmbos.
                HeaderFieldValues.Add(New CLS_FieldValues("txt297", .ClaveDepto))
                HeaderFieldValues.Add(New CLS_FieldValues("fha298", .FechaIngreso, ModEnums.FieldType.cDate))
                HeaderFieldValues.Add(New CLS_FieldValues("fha299", .FechaFinContrato, ModEnums.FieldType.cDate))
                HeaderFieldValues.Add(New CLS_FieldValues("txt300", .Movimiento))
                HeaderFieldValues.Add(New CLS_FieldValues("cve178", .ClaveDeTrabajador, ModEnums.FieldType.cAmbos))
                HeaderFieldValues.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.cAmbos))
            End With

            ' One inner list is built per detail, in Detalle's order. An empty Detalle gives an
            ' empty outer list.
            Dim DetailFieldValues As New List(Of List(Of CLS_FieldValues))
            Dim lstvals As List(Of CLS_FieldValues)
            For Each oDet As CLS_HistTrabDeptoDETInfo In EntityObject.Detalle
                lstvals = New List(Of CLS_FieldValues)
                With oDet
                    lstvals.Add(New CLS_FieldValues("fha524", .FechaIngreso, ModEnums.FieldType.cDate))
                    lstvals.Add(New CLS_FieldValues("fha525", .FechaFinContrato, ModEnums.FieldType.cDate))
                    lstvals.Add(New CLS_FieldValues("cve263", .ClaveDepto, ModEnums.FieldType.cAmbos))
                    lstvals.Add(New CLS_FieldValues("cve264", .Movimiento, ModEnums.FieldType.cAmbos))
                    lstvals.Add(New CLS_FieldValues("txt583", .MotivoDeCambio))
                    lstvals.Add(New CLS_FieldValues("descripcion", .Descripcion))
                    DetailFieldValues.Add(lstvals)
                End With
            Next

            ' Num_Doc is not among the header fields. The result is whatever InsertinBook returns
            ' for the book.
            Return Functions.InsertinBook(BookName, HeaderFieldValues, DetailFieldValues, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim sMsg = String.Format("CLS_HistTrabDeptoDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function

    Public Function Update(ByVal EntityObject As CLS_HistTrabDeptoInfo) As Integer
        Try
            If EntityObject Is Nothing Then Throw New Exception("No recibí un parámetro valido para HistTrabDepto.")
            ' These header and detail lists match Insert's. A column change must be made here, in
            ' Insert and in GetEntityObject.
            Dim HeaderFieldValues As New List(Of CLS_FieldValues)
            With EntityObject
                HeaderFieldValues.Add(New CLS_FieldValues("txt297", .ClaveDepto))
                HeaderFieldValues.Add(New CLS_FieldValues("fha298", .FechaIngreso, ModEnums.FieldType.cDate))
                HeaderFieldValues.Add(New CLS_FieldValues("fha299", .FechaFinContrato, ModEnums.FieldType.cDate))
                HeaderFieldValues.Add(New CLS_FieldValues("txt300", .Movimiento))
                HeaderFieldValues.Add(New CLS_FieldValues("cve178", .ClaveDeTrabajador, ModEnums.FieldType.cAmbos))
                HeaderFieldValues.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.cAmbos))
            End With

            Dim DetailFieldValues As New List(Of List(Of CLS_FieldValues))
            Dim lstvals As List(Of CLS_FieldValues)
            For Each oDet As CLS_HistTrabDeptoDETInfo In EntityObject.Detalle
                lstvals = New List(Of CLS_FieldValues)
                With oDet
                    lstvals.Add(New CLS_FieldValues("fha524", .FechaIngreso, ModEnums.FieldType.cDate))
                    lstvals.Add(New CLS_FieldValues("fha525", .FechaFinContrato, ModEnums.FieldType.cDate))
                    lstvals.Add(New CLS_FieldValues("cve263", .ClaveDepto, ModEnums.FieldType.cAmbos))
                    lstvals.Add(New CLS_FieldValues("cve264", .Movimiento, ModEnums.FieldType.cAmbos))
                    lstvals.Add(New CLS_FieldValues("txt583", .MotivoDeCambio))
                    lstvals.Add(New CLS_FieldValues("descripcion", .Descripcion))
                    DetailFieldValues.Add(lstvals)
                End With
            Next

            ' The record to update is identified by EntityObject.Id, which is passed separately
            ' from the field lists.
            Return Functions.UpdateinBook(BookName, HeaderFieldValues, DetailFieldValues, EntityObject.Id, CONFIG.SystemConnectionString)
        Catch ex As Exception
            Dim sMsg = String.Format("CLS_HistTrabDeptoDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMsg)
            Throw New Exception(sMsg)
        End Try
    End Function
End Class
End Namespace
