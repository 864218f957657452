' Reads and writes "Ausentismo Trabajador" book records. Each record is a header row of worker
' data plus any number of detail rows that describe absences. GetEntityObject asks Functions for
' the physical header and detail table names, selects rows by document number, and maps the column
' codes onto CLS_AusentismoTrabajadorInfo and its Detalle list. Insert and Update go the other
' way: they turn the same object into one CLS_FieldValues list for the header and one list per
' detail item, then pass both to Functions with the book name. Each method writes any failure to
' the console and rethrows it as a new Exception whose message starts with the class and method
' name.
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Namespace DataLayer
Public Class CLS_AusentismoTrabajadorDAL

#Region "Constants"
    ''' <summary>
    ''' BookName is the key that every method passes to Functions, both to look up table names and
    ''' to insert or update records.
    ''' </summary>
    Public Const BookName As String = "Ausentismo Trabajador"
    Public Const SubSetName As String = "SubSet-Ausentismo Trabajador"
    ''' <summary>
    ''' GetEntityObject does not read these two table-name constants, because its locals of the same
    ''' name shadow them.
    ''' </summary>
    Public Const HeaderTableName As String = "dbENC97"
    Public Const DetailTableName As String = "dbDET97"
#End Region

#Region "Constructors"
#End Region

#Region "Methods"
    ''' <summary>
    ''' Loads the header row whose num_doc equals Id, then every detail row with that num_doc, into
    ''' a new CLS_AusentismoTrabajadorInfo. If no header row matches, the object is still returned
    ''' with its header properties unset, and any matching detail rows are still added to it.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_AusentismoTrabajadorInfo
        Try
            ' The queries use whatever table names Functions returns for BookName from the system
            ' database, not the class constants.
            Dim HeaderTableName As String = Functions.GetHeaderTableName(CLS_AusentismoTrabajadorDAL.BookName, CONFIG.SystemConnectionString)
            Dim DetailTableName As String = Functions.GetDetailTableName(CLS_AusentismoTrabajadorDAL.BookName, CONFIG.SystemConnectionString)

            ' Id is an Integer, so formatting it into the SQL text can only insert a number.
            Dim Datos As DataTable = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", HeaderTableName, Id), CONFIG.SystemConnectionString)
            Dim result As New CLS_AusentismoTrabajadorInfo

            ' Only the first returned row is read, so if several rows share the num_doc the rest
            ' are ignored.
            If Datos IsNot Nothing Then
                If Datos.Rows.Count > 0 Then
                    ' IIf evaluates both branches, which is harmless here because reading Item on
                    ' a DBNull column does not throw. A DBNull value becomes an empty string
                    ' before it is assigned.
                    result.Id = IIf(IsDBNull(Datos.Rows(0).Item("Num_Doc")), "", Datos.Rows(0).Item("Num_Doc"))
                    result.ClaveTrabajador = IIf(IsDBNull(Datos.Rows(0).Item("cve146")), "", Datos.Rows(0).Item("cve146"))
                    result.Paterno = IIf(IsDBNull(Datos.Rows(0).Item("txt191")), "", Datos.Rows(0).Item("txt191"))
                    result.Materno = IIf(IsDBNull(Datos.Rows(0).Item("txt192")), "", Datos.Rows(0).Item("txt192"))
                    result.Nombre = IIf(IsDBNull(Datos.Rows(0).Item("txt193")), "", Datos.Rows(0).Item("txt193"))
                    result.ClaveEmpresa = IIf(IsDBNull(Datos.Rows(0).Item("clave_empresa")), "", Datos.Rows(0).Item("clave_empresa"))
                End If
            End If

            ' The num_doc>0 condition means an Id of 0 or below returns no detail rows. For
            ' example, Id = 0 yields an empty Detalle even if rows exist with num_doc 0.
            Datos = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTableName, Id), CONFIG.SystemConnectionString)
            Dim detalle As New List(Of CLS_AusentismoTrabajadorDETInfo)

            If Datos IsNot Nothing Then
                If Datos.Rows.Count > 0 Then
                    For Each dtrow As DataRow In Datos.Rows
                        Dim dt As New CLS_AusentismoTrabajadorDETInfo
                        ' A DBNull in any detail column becomes 0, including the text and date
                        ' columns.
                        dt.Fecha = IIf(IsDBNull(dtrow("fha194")), 0, dtrow("fha194"))
                        dt.TipoAusentismo = IIf(IsDBNull(dtrow("cve147")), 0, dtrow("cve147"))
                        dt.DescripcionAusentismo = IIf(IsDBNull(dtrow("txt195")), 0, dtrow("txt195"))
                        dt.Tiempo = IIf(IsDBNull(dtrow("num106")), 0, dtrow("num106"))
                        dt.CausaAusentismo = IIf(IsDBNull(dtrow("cve148")), 0, dtrow("cve148"))
                        dt.DescripcionCausa = IIf(IsDBNull(dtrow("txt196")), 0, dtrow("txt196"))
                        dt.ClaveRama = IIf(IsDBNull(dtrow("cve356")), 0, dtrow("cve356"))
                        dt.FechaFinal = IIf(IsDBNull(dtrow("fha326")), 0, dtrow("fha326"))
                        dt.Anticipadas = IIf(IsDBNull(dtrow("anticipadas")), 0, dtrow("anticipadas"))
                        dt.Periodo = IIf(IsDBNull(dtrow("periodo")), 0, dtrow("periodo"))
                        dt.Idinca = IIf(IsDBNull(dtrow("idinca")), 0, dtrow("idinca"))

                        ' Rows are appended in the order the database returns them; the query has
                        ' no ORDER BY.
                        result.Detalle.Add(dt)
                    Next
                End If
            End If
            Return result
        Catch ex As Exception
            ' The original exception is not kept as InnerException, so only its message reaches
            ' the caller.
            Dim MessageStr As String = String.Format("CLS_AusentismoTrabajadorDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(MessageStr)
            Throw New Exception(MessageStr)
        End Try
    End Function

    ''' <summary>
    ''' Builds the field lists and returns the integer that Functions.InsertinBook returns. Passing
    ''' Nothing throws inside the Try, so the caller gets that message prefixed with
    ''' "CLS_AusentismoTrabajadorDAL.Insert: ".
    ''' </summary>
    Public Function Insert(EntityObject As CLS_AusentismoTrabajadorInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                Dim Item As New List(Of CLS_FieldValues)
                With EntityObject
                    ' These column codes match the ones GetEntityObject reads. ClaveTrabajador and
                    ' ClaveEmpresa are sent as Integerss, and the three name parts as String.
                    Item.Add(New CLS_FieldValues("cve146", .ClaveTrabajador, FieldType.Integerss))
                    Item.Add(New CLS_FieldValues("txt191", .Paterno, FieldType.String))
                    Item.Add(New CLS_FieldValues("txt192", .Materno, FieldType.String))
                    Item.Add(New CLS_FieldValues("txt193", .Nombre, FieldType.String))
                    Item.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, FieldType.Integerss))
                End With

                ' Holds one inner list per detail item, in the same order as EntityObject.Detalle.
                ' An empty Detalle produces an empty outer list rather than Nothing.
                Dim ItemDet As New List(Of List(Of CLS_FieldValues))
                ' If Detalle is Nothing, the For Each throws and the error surfaces wrapped by the
                ' Catch below.
                For Each item6 As CLS_AusentismoTrabajadorDETInfo In EntityObject.Detalle
                    Dim ItemD As New List(Of CLS_FieldValues)
                    With item6
                        ' Fecha and FechaFinal are sent as DateTimes, Tiempo and Idinca as Double,
                        ' and Anticipadas and Periodo as String.
                        ItemD.Add(New CLS_FieldValues("fha194", .Fecha, FieldType.DateTimes))
                        ItemD.Add(New CLS_FieldValues("cve147", .TipoAusentismo, FieldType.Integerss))
                        ItemD.Add(New CLS_FieldValues("txt195", .DescripcionAusentismo, FieldType.String))
                        ItemD.Add(New CLS_FieldValues("cve148", .CausaAusentismo, FieldType.Integerss))
                        ItemD.Add(New CLS_FieldValues("num106", .Tiempo, FieldType.Double))
                        ItemD.Add(New CLS_FieldValues("txt196", .DescripcionCausa, FieldType.String))
                        ItemD.Add(New CLS_FieldValues("fha326", .FechaFinal, FieldType.DateTimes))
                        ItemD.Add(New CLS_FieldValues("cve356", .ClaveRama, FieldType.Integerss))
                        ItemD.Add(New CLS_FieldValues("anticipadas", .Anticipadas, FieldType.String))
                        ItemD.Add(New CLS_FieldValues("periodo", .Periodo, FieldType.String))
                        ItemD.Add(New CLS_FieldValues("idinca", .Idinca, FieldType.Double))
                    End With
                    ItemDet.Add(ItemD)
                Next
                Return Functions.InsertinBook(CLS_AusentismoTrabajadorDAL.BookName, Item, ItemDet, CONFIG.SystemConnectionString)
            Else
                Throw New Exception("No recibí un parámetro valido para Ausentismo Trabajador.")
            End If
        Catch ex As Exception
            Dim MessageStr As String = String.Format("CLS_AusentismoTrabajadorDAL.Insert: {0}", ex.Message)
            Console.WriteLine(MessageStr)
            Throw New Exception(MessageStr)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail lists as Insert, then passes them to
    ''' Functions.UpdateinBook together with .Id, which identifies the record. The result is the
    ''' integer that UpdateinBook returns.
    ''' </summary>
    Public Function Update(EntityObject As CLS_AusentismoTrabajadorInfo) As Integer
        Try
            If EntityObject IsNot Nothing Then
                ' The outer With lets .Id on the Return line refer to EntityObject; the inner With
                ' targets the same object.
                With EntityObject
                    Dim Item As New List(Of CLS_FieldValues)
                    With EntityObject
                        Item.Add(New CLS_FieldValues("cve146", .ClaveTrabajador, FieldType.Integerss))
                        Item.Add(New CLS_FieldValues("txt191", .Paterno, FieldType.String))
                        Item.Add(New CLS_FieldValues("txt192", .Materno, FieldType.String))
                        Item.Add(New CLS_FieldValues("txt193", .Nombre, FieldType.String))
                        Item.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, FieldType.Integerss))
                    End With

                    Dim ItemDet As New List(Of List(Of CLS_FieldValues))
                    For Each item6 As CLS_AusentismoTrabajadorDETInfo In EntityObject.Detalle
                        Dim ItemD As New List(Of CLS_FieldValues)
                        With item6
                            ItemD.Add(New CLS_FieldValues("fha194", .Fecha, FieldType.DateTimes))
                            ItemD.Add(New CLS_FieldValues("cve147", .TipoAusentismo, FieldType.Integerss))
                            ItemD.Add(New CLS_FieldValues("txt195", .DescripcionAusentismo, FieldType.String))
                            ItemD.Add(New CLS_FieldValues("num106", .Tiempo, FieldType.Double))
                            ItemD.Add(New CLS_FieldValues("cve148", .CausaAusentismo, FieldType.Integerss))
                            ItemD.Add(New CLS_FieldValues("txt196", .DescripcionCausa, FieldType.String))
                            ItemD.Add(New CLS_FieldValues("cve356", .ClaveRama, FieldType.Integerss))
                            ItemD.Add(New CLS_FieldValues("fha326", .FechaFinal, FieldType.DateTimes))
                            ItemD.Add(New CLS_FieldValues("anticipadas", .Anticipadas, FieldType.String))
                            ItemD.Add(New CLS_FieldValues("periodo", .Periodo, FieldType.String))
                            ItemD.Add(New CLS_FieldValues("idinca", .Idinca, FieldType.Double))
                        End With
                        ItemDet.Add(ItemD)
                    Next
                    ' The detail lists are sent whole with the header list, so the Detalle passed
                    ' in is what Functions receives for this record.
                    Return Functions.UpdateinBook(CLS_AusentismoTrabajadorDAL.BookName, Item, ItemDet, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para Ausentismo Trabajador.")
            End If
        Catch ex As Exception
            Dim MessageStr As String = String.Format("CLS_AusentismoTrabajadorDAL.Update: {0}", ex.Message)
            Console.WriteLine(MessageStr)
            Throw New Exception(MessageStr)
        End Try
    End Function
#End Region

End Class
End Namespace
