' Reads and writes "Ausentismo Trabajador" records. Each record is a header row plus detail rows,
' handled through a book-based data layer. GetEntityObject resolves the header and detail table
' names from BookName, runs two queries keyed on num_doc, and maps the columns into an info object
' whose Detalle list holds the details. Insert and Update go the other way: they turn the same
' object into a header list of CLS_FieldValues plus one inner list per detail item, then hand both
' to InsertinBook or UpdateinBook. Every method reports a failure by writing a prefixed message to
' the console and throwing a new Exception with that text.
Imports LORVAVEX
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer


Namespace DataLayer
Public Class CLS_AusentismoTrabajadorDAL
    ''' <summary>
    ''' Key passed to every book function in this class, for the table-name lookups and for the
    ''' insert and update calls, so changing it changes which book all three methods read and write.
    ''' </summary>
    Public Const BookName As String = "Ausentismo Trabajador"
    Public Const SubSetName As String = "SubSet-Ausentismo Trabajador"
    Public Const HeaderTableName As String = "dbENC97"
    Public Const DetailTableName As String = "dbDET97"
    ''' <summary>
    ''' Returns an info object even when no header row matches; its fields then keep their defaults,
    ''' and the detail query still runs.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As EntityObjects.CLS_AusentismoTrabajadorInfo
        Try
            Dim sql As String
            ' Table names come from the book lookup at run time, not from the HeaderTableName and
            ' DetailTableName constants.
            Dim HeaderTable As String = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim DetailTable = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.GetDetailTableName(BookName, [GLOBAL].CONFIG.SystemConnectionString)
            Dim dt As DataTable
            ' Id is an Integer, so it is formatted as plain digits: Id 42 gives "Select * from
            ' <header table> where num_doc = 42".
            sql = String.Format("Select * from {0} where num_doc = {1}", HeaderTable, Id)
            dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
            Dim EntityObject As New EntityObjects.CLS_AusentismoTrabajadorInfo()
            ' Only the first matching row is mapped. Each DBNull column falls back to an empty
            ' string through IIf, whose Object result is converted when assigned.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                EntityObject.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")), "", dt.Rows(0).Item("Num_Doc"))
                EntityObject.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve146")), "", dt.Rows(0).Item("cve146"))
                EntityObject.Paterno = IIf(IsDBNull(dt.Rows(0).Item("txt191")), "", dt.Rows(0).Item("txt191"))
                EntityObject.Materno = IIf(IsDBNull(dt.Rows(0).Item("txt192")), "", dt.Rows(0).Item("txt192"))
                EntityObject.Nombre = IIf(IsDBNull(dt.Rows(0).Item("txt193")), "", dt.Rows(0).Item("txt193"))
                EntityObject.ClaveEmpresa = IIf(IsDBNull(dt.Rows(0).Item("clave_empresa")), "", dt.Rows(0).Item("clave_empresa"))
            End If
            ' The num_doc>0 guard means an Id of 0 or below yields no detail rows: for Id 0,
            ' num_doc>0 and num_doc=0 cannot both hold, so Detalle stays empty.
            sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTable, Id)

            dt = PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(sql, [GLOBAL].CONFIG.SystemConnectionString)
            Dim DetailList As New List(Of EntityObjects.CLS_AusentismoTrabajadorDETInfo)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Each detail row becomes one item, in the order the query returns them. Here
                ' DBNull columns fall back to 0 rather than to an empty string.
                For Each row As DataRow In dt.Rows
                    Dim itemDet As New EntityObjects.CLS_AusentismoTrabajadorDETInfo
                    itemDet.Fecha = IIf(IsDBNull(row.Item("fha194")), 0, row.Item("fha194"))
                    itemDet.TipoAusentismo = IIf(IsDBNull(row.Item("cve147")), 0, row.Item("cve147"))
                    itemDet.DescripcionAusentismo = IIf(IsDBNull(row.Item("txt195")), 0, row.Item("txt195"))
                    itemDet.Tiempo = IIf(IsDBNull(row.Item("num106")), 0, row.Item("num106"))
                    itemDet.CausaAusentismo = IIf(IsDBNull(row.Item("cve148")), 0, row.Item("cve148"))
                    itemDet.DescripcionCausa = IIf(IsDBNull(row.Item("txt196")), 0, row.Item("txt196"))
                    itemDet.ClaveRama = IIf(IsDBNull(row.Item("cve356")), 0, row.Item("cve356"))
                    itemDet.FechaFinal = IIf(IsDBNull(row.Item("fha326")), 0, row.Item("fha326"))
                    itemDet.Anticipadas = IIf(IsDBNull(row.Item("anticipadas")), 0, row.Item("anticipadas"))
                    itemDet.Periodo = IIf(IsDBNull(row.Item("periodo")), 0, row.Item("periodo"))
                    itemDet.Idinca = IIf(IsDBNull(row.Item("idinca")), 0, row.Item("idinca"))

                    ' Items are appended to the Detalle list the entity already holds, so that
                    ' list must exist before the first row is added.
                    EntityObject.Detalle.Add(itemDet)
                Next
            End If
            Return EntityObject
        Catch ex As Exception
            ' The new Exception carries only this prefixed text, not the original exception or its
            ' stack trace. This includes failures from the table-name lookups.
            Dim message As String = String.Format("CLS_AusentismoTrabajadorDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function
    ''' <summary>
    ''' Builds field lists from the entity and sends header and details in one InsertinBook call,
    ''' returning the Integer that call gives back. A Nothing argument throws inside the Try, so the
    ''' caller sees the text prefixed with "CLS_AusentismoTrabajadorDAL.Insert: ".
    ''' </summary>
    Public Function Insert(EntityObject As GarreVel.EntityObjects.CLS_AusentismoTrabajadorInfo) As Integer
        Try
            If (EntityObject IsNot Nothing) Then
                Dim rowId As Integer = 0
                Dim EntityTemp As EntityObjects.CLS_AusentismoTrabajadorInfo = EntityObject
                Dim valuesH As New List(Of CLS_FieldValues)
                With EntityObject
                    ' Each CLS_FieldValues pairs a column name with a value and a FieldType tag;
                    ' the column names are the same ones GetEntityObject reads.
                    valuesH.Add(New CLS_FieldValues("cve146", .ClaveTrabajador, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                    valuesH.Add(New CLS_FieldValues("txt191", .Paterno, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    valuesH.Add(New CLS_FieldValues("txt192", .Materno, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    valuesH.Add(New CLS_FieldValues("txt193", .Nombre, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    valuesH.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                End With
                ' Holds one inner list per detail item, in Detalle order. With an empty Detalle,
                ' the outer list is empty rather than Nothing.
                Dim valuesD As New List(Of List(Of CLS_FieldValues))
                For Each item In EntityObject.Detalle
                    Dim itemsD As New List(Of CLS_FieldValues)
                    With item
                        itemsD.Add(New CLS_FieldValues("fha194", .Fecha, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        itemsD.Add(New CLS_FieldValues("cve147", .TipoAusentismo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        itemsD.Add(New CLS_FieldValues("txt195", .DescripcionAusentismo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("cve148", .CausaAusentismo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        itemsD.Add(New CLS_FieldValues("num106", .Tiempo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        itemsD.Add(New CLS_FieldValues("txt196", .DescripcionCausa, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("fha326", .FechaFinal, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        itemsD.Add(New CLS_FieldValues("cve356", .ClaveRama, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        itemsD.Add(New CLS_FieldValues("anticipadas", .Anticipadas, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("periodo", .Periodo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("idinca", .Idinca, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    End With
                    valuesD.Add(itemsD)
                Next
                rowId = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(CLS_AusentismoTrabajadorDAL.BookName, valuesH, valuesD, [GLOBAL].CONFIG.SystemConnectionString)
                Return rowId
            Else
                Throw New Exception("No recibí un parámetro valido para Ausentismo Trabajador.")
            End If
        Catch ex As Exception
            Dim message As String = String.Format("CLS_AusentismoTrabajadorDAL.Insert: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the same lists as Insert but calls UpdateinBook, passing EntityTemp.Id alongside
    ''' them. That Id is the value GetEntityObject fills from Num_Doc, so an entity read first
    ''' carries the document number. A Nothing argument is re-wrapped with the
    ''' "CLS_AusentismoTrabajadorDAL.Update: " prefix.
    ''' </summary>
    Public Function Update(EntityObject As GarreVel.EntityObjects.CLS_AusentismoTrabajadorInfo) As Integer
        Try
            If (EntityObject IsNot Nothing) Then
                Dim rowId As Integer = 0
                Dim EntityTemp As EntityObjects.CLS_AusentismoTrabajadorInfo = EntityObject
                Dim valuesH As New List(Of CLS_FieldValues)
                With EntityObject
                    valuesH.Add(New CLS_FieldValues("cve146", .ClaveTrabajador, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                    valuesH.Add(New CLS_FieldValues("txt191", .Paterno, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    valuesH.Add(New CLS_FieldValues("txt192", .Materno, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    valuesH.Add(New CLS_FieldValues("txt193", .Nombre, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                    valuesH.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                End With
                Dim valuesD As New List(Of List(Of CLS_FieldValues))
                ' Every detail item currently in Detalle is sent on each update, built the same
                ' way as in Insert.
                For Each item In EntityObject.Detalle
                    Dim itemsD As New List(Of CLS_FieldValues)
                    With item
                        itemsD.Add(New CLS_FieldValues("fha194", .Fecha, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        itemsD.Add(New CLS_FieldValues("cve147", .TipoAusentismo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        itemsD.Add(New CLS_FieldValues("txt195", .DescripcionAusentismo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("num106", .Tiempo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                        itemsD.Add(New CLS_FieldValues("cve148", .CausaAusentismo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        itemsD.Add(New CLS_FieldValues("txt196", .DescripcionCausa, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("cve356", .ClaveRama, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Clave))
                        itemsD.Add(New CLS_FieldValues("fha326", .FechaFinal, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Fecha))
                        itemsD.Add(New CLS_FieldValues("anticipadas", .Anticipadas, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("periodo", .Periodo, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Texto))
                        itemsD.Add(New CLS_FieldValues("idinca", .Idinca, CONSOFT.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numerico))
                    End With
                    valuesD.Add(itemsD)
                Next
                rowId = CONSOFT.CoreFoundation.eBOOK.DataLayer.Functions.UpdateinBook(CLS_AusentismoTrabajadorDAL.BookName, valuesH, valuesD, EntityTemp.Id, [GLOBAL].CONFIG.SystemConnectionString)
                Return rowId
            Else
                Throw New Exception("No recibí un parámetro valido para Ausentismo Trabajador.")
            End If
        Catch ex As Exception
            Dim message As String = String.Format("CLS_AusentismoTrabajadorDAL.Update: {0}", ex.Message)
            Console.WriteLine(message)
            Throw New Exception(message)
        End Try
    End Function
End Class
End Namespace
