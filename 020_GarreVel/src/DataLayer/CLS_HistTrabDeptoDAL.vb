' Reads and writes records of the "Hist Trab Depto" book, which stores one header row plus any
' number of detail rows per document number. GetEntityObject looks up the real header and detail
' table names from the book name at run time. It then loads the header row for a num_doc and adds
' every matching detail row to the entity's Detalle collection. Insert and Update go the other
' way, turning the entity and each detail item into lists of column name, value and type for
' Functions.InsertInBook or Functions.UpdateInBook. The column names used for reading and writing
' must stay the same in all three methods. Every failure is rethrown as a new Exception whose
' message starts with the class and method name.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Business
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace DataLayer
Public Class CLS_HistTrabDeptoDAL

    ''' <summary>
    ''' Key passed to every Functions call in this class; the table names actually queried are
    ''' looked up from it.
    ''' </summary>
    Public Const BookName As String = "Hist Trab Depto"
    ''' <summary>
    ''' Built at compile time from BookName, giving "SubSet-Hist Trab Depto".
    ''' </summary>
    Public Const SubSetName As String = "SubSet-" & BookName
    Public Const HeaderTableName As String = "dbENC123"
    Public Const DetailTableName As String = "dbDET123"

    ''' <summary>
    ''' Returns a new entity even when no header row exists for Id. Its properties then keep their
    ''' defaults, and only detail rows, if any, are added. Id is formatted straight into the SQL
    ''' text as an integer.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_HistTrabDeptoInfo
        Try
            Dim HeaderTName As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
            Dim DetailTName As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)
            Dim query As String = String.Format("Select * from {0} where num_doc = {1}", HeaderTName, Id)
            Dim dt As DataTable = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString)
            Dim obj As New EntityObjects.CLS_HistTrabDeptoInfo
            ' Only the first row is mapped, and a null column is replaced by an empty string
            ' before it is assigned.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                obj.Id = IIf(IsDBNull(dt.Rows(0).Item("Num_Doc")) = True, "", dt.Rows(0).Item("Num_Doc"))
                obj.ClaveDepto = IIf(IsDBNull(dt.Rows(0).Item("txt297")) = True, "", dt.Rows(0).Item("txt297"))

                obj.FechaIngreso = IIf(IsDBNull(dt.Rows(0).Item("fha298")) = True, "", dt.Rows(0).Item("fha298"))
                obj.FechaFinContrato = IIf(IsDBNull(dt.Rows(0).Item("fha299")) = True, "", dt.Rows(0).Item("fha299"))

                obj.Movimiento = IIf(IsDBNull(dt.Rows(0).Item("txt300")) = True, "", dt.Rows(0).Item("txt300"))

                obj.ClaveDeTrabajador = IIf(IsDBNull(dt.Rows(0).Item("cve178")) = True, "", dt.Rows(0).Item("cve178"))
                obj.ClaveEmpresa = IIf(IsDBNull(dt.Rows(0).Item("clave_empresa")) = True, "", dt.Rows(0).Item("clave_empresa"))

            End If
            ' The num_doc>0 test means an Id of zero or less never loads detail rows, even if such
            ' rows exist.
            query = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", DetailTName, Id)
            dt = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString)
            Dim detList As New List(Of EntityObjects.CLS_HistTrabDeptoDETInfo)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Each row becomes one detail item, added in the order the query returns the rows;
                ' null detail columns become 0 rather than the empty string used for the header.
                For Each row As DataRow In dt.Rows
                    Dim det As New EntityObjects.CLS_HistTrabDeptoDETInfo
                    det.FechaIngreso = IIf(IsDBNull(row.Item("fha524")) = True, 0, row.Item("fha524"))
                    det.FechaFinContrato = IIf(IsDBNull(row.Item("fha525")) = True, 0, row.Item("fha525"))
                    det.ClaveDepto = IIf(IsDBNull(row.Item("cve263")) = True, 0, row.Item("cve263"))
                    det.Movimiento = IIf(IsDBNull(row.Item("cve264")) = True, 0, row.Item("cve264"))
                    det.MotivoDeCambio = IIf(IsDBNull(row.Item("txt583")) = True, 0, row.Item("txt583"))
                    det.Descripcion = IIf(IsDBNull(row.Item("descripcion")) = True, 0, row.Item("descripcion"))
                    obj.Detalle.Add(det)
                Next
            End If
            Return obj
        Catch ex As Exception
            Dim msg = String.Format("CLS_HistTrabDeptoDAL.GetEntityObject: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever Functions.InsertInBook returns. A Nothing entity raises an exception inside
    ''' the Try, so the catch block prefixes it and the caller sees "CLS_HistTrabDeptoDAL.Insert: No
    ''' recibí un parámetro valido para HistTrabDepto.".
    ''' </summary>
    Public Function Insert(ByVal EntityObject As EntityObjects.CLS_HistTrabDeptoInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim oFieldValues As New List(Of CLS_FieldValues)
                    ' These header columns match the ones read in GetEntityObject, and Id is not
                    ' among them. ClaveDepto is written as a string here but as an integer in the
                    ' detail rows.
                    With EntityObject
                        oFieldValues.Add(New CLS_FieldValues("txt297", .ClaveDepto, ModEnums.FieldType.StringType))
                        oFieldValues.Add(New CLS_FieldValues("fha298", .FechaIngreso, ModEnums.FieldType.DateType))
                        oFieldValues.Add(New CLS_FieldValues("fha299", .FechaFinContrato, ModEnums.FieldType.DateType))
                        oFieldValues.Add(New CLS_FieldValues("txt300", .Movimiento, ModEnums.FieldType.StringType))
                        oFieldValues.Add(New CLS_FieldValues("cve178", .ClaveDeTrabajador, ModEnums.FieldType.IntegerType))
                        oFieldValues.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.IntegerType))
                    End With
                    Dim detValues As New List(Of List(Of CLS_FieldValues))
                    ' Builds one inner list per Detalle item, in collection order; an empty
                    ' Detalle sends an empty outer list, not Nothing.
                    For Each det As EntityObjects.CLS_HistTrabDeptoDETInfo In EntityObject.Detalle
                        Dim doFieldValues As New List(Of CLS_FieldValues)
                        With det
                            doFieldValues.Add(New CLS_FieldValues("fha524", .FechaIngreso, ModEnums.FieldType.DateType))
                            doFieldValues.Add(New CLS_FieldValues("fha525", .FechaFinContrato, ModEnums.FieldType.DateType))
                            doFieldValues.Add(New CLS_FieldValues("cve263", .ClaveDepto, ModEnums.FieldType.IntegerType))
                            doFieldValues.Add(New CLS_FieldValues("cve264", .Movimiento, ModEnums.FieldType.IntegerType))
                            doFieldValues.Add(New CLS_FieldValues("txt583", .MotivoDeCambio, ModEnums.FieldType.StringType))
                            doFieldValues.Add(New CLS_FieldValues("descripcion", .Descripcion, ModEnums.FieldType.StringType))
                        End With
                        detValues.Add(doFieldValues)
                    Next
                    Return Functions.InsertInBook(BookName, oFieldValues, detValues, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para HistTrabDepto.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_HistTrabDeptoDAL.Insert: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same header and detail lists as Insert, so any column change must be made in
    ''' both. The entity's Id is passed separately to UpdateInBook to pick the record, and its
    ''' result is returned unchanged.
    ''' </summary>
    Public Function Update(ByVal EntityObject As EntityObjects.CLS_HistTrabDeptoInfo) As Integer
        Try
            If Not EntityObject Is Nothing Then
                With EntityObject
                    Dim oFieldValues As New List(Of CLS_FieldValues)
                    With EntityObject
                        oFieldValues.Add(New CLS_FieldValues("txt297", .ClaveDepto, ModEnums.FieldType.StringType))
                        oFieldValues.Add(New CLS_FieldValues("fha298", .FechaIngreso, ModEnums.FieldType.DateType))
                        oFieldValues.Add(New CLS_FieldValues("fha299", .FechaFinContrato, ModEnums.FieldType.DateType))
                        oFieldValues.Add(New CLS_FieldValues("txt300", .Movimiento, ModEnums.FieldType.StringType))
                        oFieldValues.Add(New CLS_FieldValues("cve178", .ClaveDeTrabajador, ModEnums.FieldType.IntegerType))
                        oFieldValues.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, ModEnums.FieldType.IntegerType))
                    End With
                    Dim detValues As New List(Of List(Of CLS_FieldValues))
                    For Each det As EntityObjects.CLS_HistTrabDeptoDETInfo In EntityObject.Detalle
                        Dim doFieldValues As New List(Of CLS_FieldValues)
                        With det
                            doFieldValues.Add(New CLS_FieldValues("fha524", .FechaIngreso, ModEnums.FieldType.DateType))
                            doFieldValues.Add(New CLS_FieldValues("fha525", .FechaFinContrato, ModEnums.FieldType.DateType))
                            doFieldValues.Add(New CLS_FieldValues("cve263", .ClaveDepto, ModEnums.FieldType.IntegerType))
                            doFieldValues.Add(New CLS_FieldValues("cve264", .Movimiento, ModEnums.FieldType.IntegerType))
                            doFieldValues.Add(New CLS_FieldValues("txt583", .MotivoDeCambio, ModEnums.FieldType.StringType))
                            doFieldValues.Add(New CLS_FieldValues("descripcion", .Descripcion, ModEnums.FieldType.StringType))
                        End With
                        detValues.Add(doFieldValues)
                    Next
                    Return Functions.UpdateInBook(BookName, oFieldValues, detValues, .Id, CONFIG.SystemConnectionString)
                End With
            Else
                Throw New Exception("No recibí un parámetro valido para HistTrabDepto.")
            End If
        Catch ex As Exception
            Dim msg = String.Format("CLS_HistTrabDeptoDAL.Update: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

End Class
End Namespace
