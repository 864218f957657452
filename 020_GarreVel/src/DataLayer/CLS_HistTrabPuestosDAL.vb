' Converts one header-and-detail book record between its entity objects and the database.
' GetEntityObject reads one header row and its detail rows for a document number. Insert and
' Update flatten an entity into lists of column, value and type, then pass them to the book's
' insert and update functions. Table names are looked up from BookName, so one book name ties
' reads and writes together. The column names written by Insert and Update are the ones
' GetEntityObject reads back, so a column change must be made in all three methods.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports NS = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports EO = GarreVel.EntityObjects
Namespace DataLayer
Public Class CLS_HistTrabPuestosDAL
    ''' <summary>
    ''' Key passed to every NS.Functions call here, both to resolve the header and detail table
    ''' names and to insert or update the record.
    ''' </summary>
    Public Const BookName As String = "Hist Trab Puestos"
    Public Const SubSetName As String = "SubSet-Hist Trab Puestos"
    Public Const HeaderTableName As String = "dbENC122"
    Public Const DetailTableName As String = "dbDET122"

#Region "Enumers"
#End Region

#Region "Screen Controls"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Builds an entity from the header table and then appends one detail object per detail row;
    ''' both tables are filtered on num_doc equal to Id.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As EO.CLS_HistTrabPuestosInfo
        Try

            Dim sql As String
            ' Header and detail table names are resolved at runtime for BookName on the system
            ' connection rather than written into the SQL.
            Dim Table As String = NS.Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetTable As String = NS.Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
            sql = String.Format("Select * from {0} where num_doc = {1}", Table, Id)
            Dim dtbDoc As DataTable = SqlHelper.ExecuteDatatable(sql, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Dim _Object As New EO.CLS_HistTrabPuestosInfo
            ' With no header row, the header properties keep their defaults but the detail query
            ' still runs, so for Id 57 with detail rows and no header the result has an unset Id
            ' and a filled Detalle.
            If Not dtbDoc Is Nothing AndAlso dtbDoc.Rows.Count > 0 Then
                ' Only Rows(0) is read, so if several header rows share num_doc the later ones are
                ' ignored. IIf evaluates both branches, which is harmless here because the row is
                ' known to exist.
                _Object.Id = IIf(IsDBNull(dtbDoc.Rows(0)("Num_Doc")), "", dtbDoc.Rows(0)("Num_Doc"))
                _Object.ClavedeTrabajador = IIf(IsDBNull(dtbDoc.Rows(0)("cve177")), "", dtbDoc.Rows(0)("cve177"))
                _Object.ClavedePuesto = IIf(IsDBNull(dtbDoc.Rows(0)("txt292")), "", dtbDoc.Rows(0)("txt292"))
                _Object.ClavedeCambio = IIf(IsDBNull(dtbDoc.Rows(0)("txt293")), "", dtbDoc.Rows(0)("txt293"))
                _Object.FechaIngreso = IIf(IsDBNull(dtbDoc.Rows(0)("fha294")), "", dtbDoc.Rows(0)("fha294"))
                _Object.FechaFinContrato = IIf(IsDBNull(dtbDoc.Rows(0)("fha295")), "", dtbDoc.Rows(0)("fha295"))
                _Object.Movimiento = IIf(IsDBNull(dtbDoc.Rows(0)("txt296")), "", dtbDoc.Rows(0)("txt296"))
                _Object.Clave_Empresa = IIf(IsDBNull(dtbDoc.Rows(0)("clave_empresa")), "", dtbDoc.Rows(0)("clave_empresa"))
            End If

            ' The num_doc>0 condition means an Id of 0 or below never returns detail rows, even
            ' though the header query has no such guard.
            sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetTable, Id)
            dtbDoc = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)
            Dim objDetail As EO.CLS_HistTrabPuestosDETInfo
            Dim _listDet As New List(Of EO.CLS_HistTrabPuestosDETInfo)
            If Not dtbDoc Is Nothing AndAlso dtbDoc.Rows.Count > 0 Then
                For Each row As DataRow In dtbDoc.Rows
                    objDetail = New EO.CLS_HistTrabPuestosDETInfo
                    ' Null detail columns fall back to 0, except the text columns, which fall back
                    ' to the empty string as header columns do.
                    objDetail.ClavePuesto = IIf(IsDBNull(row("cve260")), 0, row("cve260"))
                    objDetail.ClaveCambio = IIf(IsDBNull(row("cve261")), 0, row("cve261"))
                    objDetail.FechaIngreso = IIf(IsDBNull(row("fha521")), 0, row("fha521"))
                    objDetail.FechaFinContrato = IIf(IsDBNull(row("fha522")), 0, row("fha522"))
                    objDetail.Movimiento = IIf(IsDBNull(row("cve262")), 0, row("cve262"))
                    objDetail.MotivodeCambio = IIf(IsDBNull(row("txt582")), "", row("txt582"))
                    objDetail.Descripcion = IIf(IsDBNull(row("descripcion")), "", row("descripcion"))
                    ' The query has no ORDER BY, so Detalle follows whatever row order the
                    ' database returns.
                    _Object.Detalle.Add(objDetail)
                Next
            End If
            Return _Object

        Catch ex As Exception
            ' The original exception is reduced to its message, prefixed with class and method
            ' name, written to the console and rethrown as a plain Exception.
            Dim sMessage As String = String.Format("CLS_HistTrabPuestosDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Function

    ''' <summary>
    ''' Passes the header fields and one field list per detail entry to InsertinBook and returns its
    ''' Integer result unchanged.
    ''' </summary>
    Public Function Insert(EntityObject As EO.CLS_HistTrabPuestosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim _Object = DirectCast(EntityObject, EO.CLS_HistTrabPuestosInfo)
                Dim _Fields As New List(Of Common.DataLayer.CLS_FieldValues)
                With DirectCast(EntityObject, EO.CLS_HistTrabPuestosInfo)
                    ' Each CLS_FieldValues carries column name, value and field type; the types
                    ' chosen here decide how the book layer formats each value, so they should
                    ' match the column's kind.
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("cve177", .ClavedeTrabajador, NS.ModEnums.FieldType.cTypeText))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("txt292", .ClavedePuesto, NS.ModEnums.FieldType.cTypeString))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("txt293", .ClavedeCambio, NS.ModEnums.FieldType.cTypeString))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("fha294", .FechaIngreso, NS.ModEnums.FieldType.cTypeDate))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("fha295", .FechaFinContrato, NS.ModEnums.FieldType.cTypeDate))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("txt296", .Movimiento, NS.ModEnums.FieldType.cTypeString))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("clave_empresa", .Clave_Empresa, NS.ModEnums.FieldType.cTypeText))
                End With

                Dim _Details As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                Dim _detail As List(Of Common.DataLayer.CLS_FieldValues)
                ' Each detail entry becomes its own field list, kept in Detalle order. An empty
                ' Detalle yields an empty _Details, so only the header fields are sent.
                For Each _det As EO.CLS_HistTrabPuestosDETInfo In EntityObject.Detalle
                    _detail = New List(Of Common.DataLayer.CLS_FieldValues)
                    With DirectCast(_det, EO.CLS_HistTrabPuestosDETInfo)
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("cve260", .ClavePuesto, NS.ModEnums.FieldType.cTypeText))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("cve261", .ClaveCambio, NS.ModEnums.FieldType.cTypeText))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("fha521", .FechaIngreso, NS.ModEnums.FieldType.cTypeDate))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("fha522", .FechaFinContrato, NS.ModEnums.FieldType.cTypeDate))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("cve262", .Movimiento, NS.ModEnums.FieldType.cTypeText))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("txt582", .MotivodeCambio, NS.ModEnums.FieldType.cTypeString))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("descripcion", .Descripcion, NS.ModEnums.FieldType.cTypeString))
                    End With
                    _Details.Add(_detail)
                Next

                ' The value returned is whatever InsertinBook produces for this book; nothing here
                ' checks or changes it.
                Return NS.Functions.InsertinBook(BookName, _Fields, _Details, CONFIG.SystemConnectionString)
            Else
                ' This throw is caught by the method's own Catch, so callers see
                ' "CLS_HistTrabPuestosDAL.Insert: " followed by this text.
                Throw New Exception("No recibí un parámetro valido para Hist. Trab. Puestos.")
            End If
        Catch ex As Exception
            Dim sMessage As String = String.Format("CLS_HistTrabPuestosDAL.Insert: {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Function

    ''' <summary>
    ''' Same field mapping as Insert, but the record to change is identified by the entity's Id. A
    ''' changed column or type must be made in both methods.
    ''' </summary>
    Public Function Update(EntityObject As EO.CLS_HistTrabPuestosInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                Dim _Object = DirectCast(EntityObject, EO.CLS_HistTrabPuestosInfo)
                Dim _Fields As New List(Of Common.DataLayer.CLS_FieldValues)
                With DirectCast(EntityObject, EO.CLS_HistTrabPuestosInfo)
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("cve177", .ClavedeTrabajador, NS.ModEnums.FieldType.cTypeText))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("txt292", .ClavedePuesto, NS.ModEnums.FieldType.cTypeString))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("txt293", .ClavedeCambio, NS.ModEnums.FieldType.cTypeString))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("fha294", .FechaIngreso, NS.ModEnums.FieldType.cTypeDate))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("fha295", .FechaFinContrato, NS.ModEnums.FieldType.cTypeDate))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("txt296", .Movimiento, NS.ModEnums.FieldType.cTypeString))
                    _Fields.Add(New Common.DataLayer.CLS_FieldValues("clave_empresa", .Clave_Empresa, NS.ModEnums.FieldType.cTypeText))
                End With

                Dim _Details As New List(Of List(Of Common.DataLayer.CLS_FieldValues))
                Dim _detail As List(Of Common.DataLayer.CLS_FieldValues)
                ' The whole Detalle list is rebuilt and sent on each update, one field list per
                ' entry, in list order.
                For Each _det As EO.CLS_HistTrabPuestosDETInfo In EntityObject.Detalle
                    _detail = New List(Of Common.DataLayer.CLS_FieldValues)
                    With DirectCast(_det, EO.CLS_HistTrabPuestosDETInfo)
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("cve260", .ClavePuesto, NS.ModEnums.FieldType.cTypeText))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("cve261", .ClaveCambio, NS.ModEnums.FieldType.cTypeText))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("fha521", .FechaIngreso, NS.ModEnums.FieldType.cTypeDate))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("fha522", .FechaFinContrato, NS.ModEnums.FieldType.cTypeDate))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("cve262", .Movimiento, NS.ModEnums.FieldType.cTypeText))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("txt582", .MotivodeCambio, NS.ModEnums.FieldType.cTypeString))
                        _detail.Add(New Common.DataLayer.CLS_FieldValues("descripcion", .Descripcion, NS.ModEnums.FieldType.cTypeString))
                    End With
                    _Details.Add(_detail)
                Next

                ' _Object.Id selects the document to update, so the entity must carry the Id of an
                ' existing record, such as one returned by GetEntityObject.
                Return NS.Functions.UpdateinBook(BookName, _Fields, _Details, _Object.Id, CONFIG.SystemConnectionString)
            Else
                ' Caught by the Catch below, so the message reaches callers prefixed with
                ' "CLS_HistTrabPuestosDAL.Update: ".
                Throw New Exception("No recibí un parámetro valido para Hist. Trab. Puestos.")
            End If
        Catch ex As Exception
            ' Same wrapping as the other methods; only the message text survives the rethrow.
            Dim sMessage As String = String.Format("CLS_HistTrabPuestosDAL.Update: {0}", ex.Message)
            Console.WriteLine(sMessage)
            Throw New Exception(sMessage)
        End Try
    End Function

#End Region

End Class
End Namespace
