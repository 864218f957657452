' Maps one "Hist Trab Puestos" book record between the database and CLS_HistTrabPuestosInfo. The
' header fields come from a single row, and the Detalle collection holds one
' CLS_HistTrabPuestosDETInfo per detail row. GetEntityObject resolves the header and detail table
' names from BookName at run time, reads the header row by document number, and then reads every
' matching detail row. Insert and Update go the other way: they flatten the entity into a header
' list of column, value and type triples plus one such list per detail item, and pass both to the
' book helpers with the same BookName. Each method wraps any failure in a new exception whose
' message starts with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.DataAccess
Imports GarreVel.EntityObjects

Namespace DataLayer
Public Class CLS_HistTrabPuestosDAL
    ''' <summary>
    ''' Shared key for every table-name lookup and book write below, so reads and writes address the
    ''' same book; changing it redirects all three methods.
    ''' </summary>
    Public Const BookName As String = "Hist Trab Puestos"
    Public Const SubSetName As String = "SubSet-Hist Trab Puestos"
    Public Const HeaderTableName As String = "dbENC122"
    Public Const DetailTableName As String = "dbDET122"


    ''' <summary>
    ''' Builds the entity for document number Id. When no header row exists, the returned object
    ''' keeps its default header values, but detail rows with that number are still loaded.
    ''' </summary>
    Public Function GetEntityObject(Id As Integer) As CLS_HistTrabPuestosInfo
        Try
            'variables
            Dim NameTableEnc As String = GetHeaderTableName(BookName, SystemConnectionString)
            Dim NameTableDet As String = GetDetailTableName(BookName, SystemConnectionString)
            'Obteniendo datos de la tabla de encabezado
            Dim dtEnc = SqlHelper.ExecuteDatatable(String.Format("Select * from {0} where num_doc = {1}", NameTableEnc, Id), SystemConnectionString)
            Dim oTrabPuestos As New CLS_HistTrabPuestosInfo
            If dtEnc IsNot Nothing AndAlso dtEnc.Rows.Count > 0 Then
                ' Only the first row is read. A null header column becomes an empty string, which
                ' IIf returns as Object and Visual Basic then converts to the property's type; IIf
                ' evaluates both branches, so the column is read even when it is null.
                oTrabPuestos.Id = IIf(IsDBNull(dtEnc.Rows(0).Item("Num_Doc")), "", dtEnc.Rows(0).Item("Num_Doc")) 'id del libro
                oTrabPuestos.ClavedeTrabajador = IIf(IsDBNull(dtEnc.Rows(0).Item("cve177")), "", dtEnc.Rows(0).Item("cve177")) 'clave Trabajador
                oTrabPuestos.ClavedePuesto = IIf(IsDBNull(dtEnc.Rows(0).Item("txt292")), "", dtEnc.Rows(0).Item("txt292")) 'clave Puesto
                oTrabPuestos.ClavedeCambio = IIf(IsDBNull(dtEnc.Rows(0).Item("txt293")), "", dtEnc.Rows(0).Item("txt293")) 'clave Cambio
                oTrabPuestos.FechaIngreso = IIf(IsDBNull(dtEnc.Rows(0).Item("fha294")), "", dtEnc.Rows(0).Item("fha294")) 'Fecha de Ingreso
                oTrabPuestos.FechaFinContrato = IIf(IsDBNull(dtEnc.Rows(0).Item("fha295")), "", dtEnc.Rows(0).Item("fha295")) 'Fecha de Fin de Contrato
                oTrabPuestos.Movimiento = IIf(IsDBNull(dtEnc.Rows(0).Item("txt296")), "", dtEnc.Rows(0).Item("txt296")) 'Movimiento
                oTrabPuestos.Clave_Empresa = IIf(IsDBNull(dtEnc.Rows(0).Item("clave_empresa")), "", dtEnc.Rows(0).Item("clave_empresa")) 'clave Empresa
                'Obteniendo datos de la tabla de detalle
            End If
            ' The same DataTable variable is reused for the detail query. The num_doc>0 term means
            ' an Id of 0 or below returns no detail rows.
            dtEnc = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", NameTableDet, Id), SystemConnectionString)
            Dim lstInfoHistPuestosDET As New List(Of CLS_HistTrabPuestosDETInfo)
            If dtEnc IsNot Nothing AndAlso dtEnc.Rows.Count > 0 Then
                ' Rows are appended to Detalle in the order the query returns them; there is no
                ' ORDER BY, so the sequence follows the database's row order.
                For Each row As DataRow In dtEnc.Rows
                    Dim oTrabPuestosDet As New CLS_HistTrabPuestosDETInfo
                    ' Unlike the header, a null detail column is replaced with 0, including date
                    ' fields; only the reason and description text fields get an empty string.
                    oTrabPuestosDet.ClavePuesto = IIf(IsDBNull(row.Item("cve260")), 0, row.Item("cve260")) 'clave Puesto Det
                    oTrabPuestosDet.ClaveCambio = IIf(IsDBNull(row.Item("cve261")), 0, row.Item("cve261")) 'clave Cambio Det
                    oTrabPuestosDet.FechaIngreso = IIf(IsDBNull(row.Item("fha521")), 0, row.Item("fha521")) 'fecha de ingreso Det
                    oTrabPuestosDet.FechaFinContrato = IIf(IsDBNull(row.Item("fha522")), 0, row.Item("fha522")) 'fecha Fin Contrato Det
                    oTrabPuestosDet.Movimiento = IIf(IsDBNull(row.Item("cve262")), 0, row.Item("cve262")) 'clave Movimiento Det
                    oTrabPuestosDet.MotivodeCambio = IIf(IsDBNull(row.Item("txt582")), "", row.Item("txt582")) 'Motivo de Cambio Det
                    oTrabPuestosDet.Descripcion = IIf(IsDBNull(row.Item("descripcion")), "", row.Item("descripcion")) 'Descripcion Det
                    'Agregando objetos a la lista de detalle
                    oTrabPuestos.Detalle.Add(oTrabPuestosDet)
                Next
            End If
            ' The same object is returned whether or not either query found rows, so a missing
            ' document can't be told apart by checking for Nothing.
            Return oTrabPuestos 'retornando objeto info
        Catch ex As Exception
            ' Prefixes the method name, e.g. "CLS_HistTrabPuestosDAL.GetEntityObject: <original
            ' message>"; only the message text is carried into the new exception.
            Dim Mensaje As String = "CLS_HistTrabPuestosDAL.GetEntityObject: " & ex.Message
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function
    'metodo de insercion 
    Public Function Insert(ByVal EntityObject As CLS_HistTrabPuestosInfo) As Integer
        ' Writes a new document. Id is not part of the header list, so the document number is left
        ' to InsertinBook, and its integer result is returned unchanged.
        Try
            'verificar si nuestro objeto es correcto
            If EntityObject IsNot Nothing Then
                Dim lstEnc As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues) 'creando lista de encabezado
                With EntityObject
                    ' The field type tells the book helper how to treat each value. Worker and
                    ' company keys go as numeric, post, change and movement keys as text, and the
                    ' two dates as dates; in the detail rows below, the post, change and movement
                    ' keys are numeric instead.
                    lstEnc.Add(New CLS_FieldValues("cve177", .ClavedeTrabajador, FieldType.tipoNumerico))
                    lstEnc.Add(New CLS_FieldValues("txt292", .ClavedePuesto, FieldType.tipoTexto))
                    lstEnc.Add(New CLS_FieldValues("txt293", .ClavedeCambio, FieldType.tipoTexto))
                    lstEnc.Add(New CLS_FieldValues("fha294", .FechaIngreso, FieldType.tipoFecha))
                    lstEnc.Add(New CLS_FieldValues("fha295", .FechaFinContrato, FieldType.tipoFecha))
                    lstEnc.Add(New CLS_FieldValues("txt296", .Movimiento, FieldType.tipoTexto))
                    lstEnc.Add(New CLS_FieldValues("clave_empresa", .Clave_Empresa, FieldType.tipoNumerico))
                End With
                'objeto detalle de Puesto Enc
                Dim lstdet As New List(Of List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues))
                ' Each detail item becomes its own inner list with the same seven columns, kept in
                ' Detalle order. An empty Detalle gives an empty outer list, so only the header is
                ' sent.
                For Each oDEt As CLS_HistTrabPuestosDETInfo In EntityObject.Detalle
                    Dim lst As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                    With oDEt
                        lst.Add(New CLS_FieldValues("cve260", .ClavePuesto, FieldType.tipoNumerico))
                        lst.Add(New CLS_FieldValues("cve261", .ClaveCambio, FieldType.tipoNumerico))
                        lst.Add(New CLS_FieldValues("fha521", .FechaIngreso, FieldType.tipoFecha))
                        lst.Add(New CLS_FieldValues("fha522", .FechaFinContrato, FieldType.tipoFecha))
                        lst.Add(New CLS_FieldValues("cve262", .Movimiento, FieldType.tipoNumerico))
                        lst.Add(New CLS_FieldValues("txt582", .MotivodeCambio, FieldType.tipoTexto))
                        lst.Add(New CLS_FieldValues("descripcion", .Descripcion, FieldType.tipoTexto))
                    End With
                    lstdet.Add(lst)
                Next
                Return InsertinBook(BookName, lstEnc, lstdet, SystemConnectionString)
            Else
                ' Thrown inside the Try, so the catch wraps it and the caller sees
                ' "CLS_HistTrabPuestosDAL.Insert: No recibí un parámetro valido para Hist. Trab.
                ' Puestos.".
                Throw New Exception("No recibí un parámetro valido para Hist. Trab. Puestos.")
            End If
        Catch ex As Exception
            Dim Mensaje As String = "CLS_HistTrabPuestosDAL.Insert: " & ex.Message
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function
    'metodo de actualizacion
    Public Function Update(EntityObject As CLS_HistTrabPuestosInfo) As Integer
        ' Builds the same header and detail lists as Insert and passes them with the entity's Id.
        ' The column lists here, in Insert and in GetEntityObject must change together to keep
        ' reads and writes aligned.
        Try
            'verificar si nuestro objeto es correcto
            If EntityObject IsNot Nothing Then
                With EntityObject
                    Dim lstEnc As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues) 'creando lista de encabezado
                    With EntityObject
                        lstEnc.Add(New CLS_FieldValues("cve177", .ClavedeTrabajador, FieldType.tipoNumerico))
                        lstEnc.Add(New CLS_FieldValues("txt292", .ClavedePuesto, FieldType.tipoTexto))
                        lstEnc.Add(New CLS_FieldValues("txt293", .ClavedeCambio, FieldType.tipoTexto))
                        lstEnc.Add(New CLS_FieldValues("fha294", .FechaIngreso, FieldType.tipoFecha))
                        lstEnc.Add(New CLS_FieldValues("fha295", .FechaFinContrato, FieldType.tipoFecha))
                        lstEnc.Add(New CLS_FieldValues("txt296", .Movimiento, FieldType.tipoTexto))
                        lstEnc.Add(New CLS_FieldValues("clave_empresa", .Clave_Empresa, FieldType.tipoNumerico))
                    End With
                    'objeto detalle de Puesto Enc
                    Dim lstdet As New List(Of List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues))
                    For Each oDEt As CLS_HistTrabPuestosDETInfo In EntityObject.Detalle
                        Dim lst As New List(Of LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.CLS_FieldValues)
                        With oDEt
                            lst.Add(New CLS_FieldValues("cve260", .ClavePuesto, FieldType.tipoNumerico))
                            lst.Add(New CLS_FieldValues("cve261", .ClaveCambio, FieldType.tipoNumerico))
                            lst.Add(New CLS_FieldValues("fha521", .FechaIngreso, FieldType.tipoFecha))
                            lst.Add(New CLS_FieldValues("fha522", .FechaFinContrato, FieldType.tipoFecha))
                            lst.Add(New CLS_FieldValues("cve262", .Movimiento, FieldType.tipoNumerico))
                            lst.Add(New CLS_FieldValues("txt582", .MotivodeCambio, FieldType.tipoTexto))
                            lst.Add(New CLS_FieldValues("descripcion", .Descripcion, FieldType.tipoTexto))
                        End With
                        lstdet.Add(lst)
                    Next
                    ' The inner With has already ended, so .Id resolves against the outer With
                    ' EntityObject and sends the entity's own document number.
                    Return UpdateinBook(BookName, lstEnc, lstdet, .Id, SystemConnectionString)
                End With
            Else
                ' Wrapped the same way as in Insert, so the caller sees this text after
                ' "CLS_HistTrabPuestosDAL.Update: ".
                Throw New Exception("No recibí un parámetro valido para Hist. Trab. Puestos.")
            End If
        Catch ex As Exception
            Dim Mensaje As String = "CLS_HistTrabPuestosDAL.Update: " & ex.Message
            Console.WriteLine(Mensaje)
            Throw New Exception(Mensaje)
        End Try
    End Function
End Class
End Namespace
