' Moves "Ultimo Movimiento" records between CLS_UltimoMovimientoInfo and two tables: one header
' row and any number of detail rows, linked by num_doc. The header maps ClaveTrabajador to cve236
' and the four Sueldo values to num259 to num262. Each detail item maps its four Sueldo values to
' num263 to num266 and Fecha to fha476. GetEntityObject runs one query for the header and a second
' for the details. Insert and Update turn Detalle into one field list per item, in list order, and
' pass header and details together to the shared book routine. Errors are written to the console
' and rethrown with the class and method name prefixed.
Imports Core = LORVAVEX.MINETRA.CoreFoundation
Imports proc = LORVAVEX.PROCNASA.DataAccess
Imports sc = GarreVel.SharedClass
Imports ef = GarreVel.EntityObjects
Imports db = LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer

    Public Class CLS_UltimoMovimientoDAL
        ''' <summary>
        ''' Book key used to resolve both the header and the detail table names.
        ''' </summary>
        Public Const BookName As String = "Ultimo Movimiento"
        Public Const SubSetName As String = "SubSet-Ultimo Movimiento"
        Public Const HeaderTableName As String = "dbENC188"
        Public Const DetailTableName As String = "dbDET188"

        ''' <summary>
        ''' The detail query runs even when no header row is found, so the result can hold details
        ''' with default header values. Detail items are appended to itm.Detalle without creating
        ''' the list, so a new CLS_UltimoMovimientoInfo must already provide it.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As ef.CLS_UltimoMovimientoInfo
            Try
                Dim hdr As String = Functions.GetHeaderTableName(BookName, db.CONFIG.SystemConnectionString)
                ' The detail table is resolved from the same book name as the header table.
                Dim det As String = Functions.GetDetailTableName(BookName, db.CONFIG.SystemConnectionString)
                Dim sql As String = String.Format("Select * from {0} where num_doc = {1}", hdr, Id)
                Dim dt As DataTable = proc.SqlHelper.ExecuteDatatable(sql, db.CONFIG.SystemConnectionString)
                Dim itm As New ef.CLS_UltimoMovimientoInfo
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        itm.Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                        itm.ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve236")), "", dt.Rows(0)("cve236"))
                        ' A null header numeric column falls back to "", while a null detail
                        ' column falls back to 0.
                        itm.SueldoDiario = IIf(IsDBNull(dt.Rows(0)("num259")), "", dt.Rows(0)("num259"))
                        itm.SueldoVariable = IIf(IsDBNull(dt.Rows(0)("num260")), "", dt.Rows(0)("num260"))
                        itm.SueldoIntegrado = IIf(IsDBNull(dt.Rows(0)("num261")), "", dt.Rows(0)("num261"))
                        itm.SueldoIntReal = IIf(IsDBNull(dt.Rows(0)("num262")), "", dt.Rows(0)("num262"))
                    End If
                End If
                ' The num_doc>0 condition means that an Id of 0 or below returns no detail rows,
                ' even if such rows exist.
                sql = String.Format("select * from {0} where (num_doc>0)and(num_doc={1})", det, Id)
                dt = proc.SqlHelper.ExecuteDatatable(sql, db.CONFIG.SystemConnectionString)
                Dim ldet As New List(Of ef.CLS_UltimoMovimientoDETInfo)
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        ' Each detail row becomes one item in the order the database returns them;
                        ' the query has no ORDER BY.
                        For Each dr As DataRow In dt.Rows
                            Dim detitm As New ef.CLS_UltimoMovimientoDETInfo

                            detitm.SueldoDiario = IIf(IsDBNull(dr("num263")), 0, dr("num263"))
                            detitm.SueldoVariable = IIf(IsDBNull(dr("num264")), 0, dr("num264"))
                            detitm.SueldoIntegrado = IIf(IsDBNull(dr("num265")), 0, dr("num265"))
                            detitm.SueldoIntReal = IIf(IsDBNull(dr("num266")), 0, dr("num266"))
                            ' A null fha476 value is replaced with 0 before it is assigned to
                            ' Fecha.
                            detitm.Fecha = IIf(IsDBNull(dr("fha476")), 0, dr("fha476"))
                            itm.Detalle.Add(detitm)
                        Next
                    End If

                End If
                Return itm

            Catch ex As Exception
                Dim msgerr As String = String.Format("CLS_UltimoMovimientoDAL.GetEntityObject: {0}", ex.Message)
                Console.WriteLine(msgerr)
                Throw New Exception(msgerr)
            End Try
        End Function

        ''' <summary>
        ''' Returns whatever InsertinBook returns. Id is not sent, and Detalle must not be Nothing,
        ''' or the For Each below fails and the error surfaces as a wrapped exception.
        ''' </summary>
        Public Function Insert(EntityObject As ef.CLS_UltimoMovimientoInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            ' The header columns and types here must stay identical to those in
                            ' Update and to the column names read in GetEntityObject.
                            Fields.Add(New CLS_FieldValues("cve236", .ClaveTrabajador, ModEnums.FieldType.Combo))
                            Fields.Add(New CLS_FieldValues("num259", .SueldoDiario, ModEnums.FieldType.Numero))
                            Fields.Add(New CLS_FieldValues("num260", .SueldoVariable, ModEnums.FieldType.Numero))
                            Fields.Add(New CLS_FieldValues("num261", .SueldoIntegrado, ModEnums.FieldType.Numero))
                            Fields.Add(New CLS_FieldValues("num262", .SueldoIntReal, ModEnums.FieldType.Numero))
                        End With
                        ' Holds one inner field list per detail item, in the same order as
                        ' Detalle. An empty Detalle gives an empty list rather than Nothing.
                        Dim Dets As New List(Of List(Of CLS_FieldValues))
                        For Each det As ef.CLS_UltimoMovimientoDETInfo In EntityObject.Detalle
                            Dim DetFields As New List(Of CLS_FieldValues)
                            With det
                                DetFields.Add(New CLS_FieldValues("num263", .SueldoDiario, ModEnums.FieldType.Numero))
                                DetFields.Add(New CLS_FieldValues("num264", .SueldoVariable, ModEnums.FieldType.Numero))
                                DetFields.Add(New CLS_FieldValues("num265", .SueldoIntegrado, ModEnums.FieldType.Numero))
                                DetFields.Add(New CLS_FieldValues("num266", .SueldoIntReal, ModEnums.FieldType.Numero))
                                ' Fecha is the only detail value tagged Fecha; the others are
                                ' tagged Numero.
                                DetFields.Add(New CLS_FieldValues("fha476", .Fecha, ModEnums.FieldType.Fecha))
                            End With
                            Dets.Add(DetFields)
                        Next
                        Return InsertinBook(BookName, Fields, Dets, db.CONFIG.SystemConnectionString)
                    End With
                Else
                    ' A null EntityObject is thrown inside the Try and reaches the caller as
                    ' "CLS_UltimoMovimientoDAL.Insert: " followed by this text.
                    Throw New Exception("No recibí un parámetro valido para UltimoMovimiento.")
                End If
            Catch ex As Exception
                Dim MsgErr As String = String.Format("CLS_UltimoMovimientoDAL.Insert: {0}", ex.Message)
                Console.WriteLine(MsgErr)
                Throw New Exception(MsgErr)
            End Try
        End Function
        ''' <summary>
        ''' Builds the same header fields and detail lists as Insert and sends them with .Id to
        ''' UpdateinBook. The whole current Detalle list is passed each time.
        ''' </summary>
        Public Function Update(EntityObject As ef.CLS_UltimoMovimientoInfo) As Integer
            Try
                If Not EntityObject Is Nothing Then
                    With EntityObject
                        Dim Fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            Fields.Add(New CLS_FieldValues("cve236", .ClaveTrabajador, ModEnums.FieldType.Combo))
                            Fields.Add(New CLS_FieldValues("num259", .SueldoDiario, ModEnums.FieldType.Numero))
                            Fields.Add(New CLS_FieldValues("num260", .SueldoVariable, ModEnums.FieldType.Numero))
                            Fields.Add(New CLS_FieldValues("num261", .SueldoIntegrado, ModEnums.FieldType.Numero))
                            Fields.Add(New CLS_FieldValues("num262", .SueldoIntReal, ModEnums.FieldType.Numero))
                        End With
                        Dim Dets As New List(Of List(Of CLS_FieldValues))
                        For Each det As ef.CLS_UltimoMovimientoDETInfo In EntityObject.Detalle
                            Dim DetFields As New List(Of CLS_FieldValues)
                            With det
                                DetFields.Add(New CLS_FieldValues("num263", .SueldoDiario, ModEnums.FieldType.Numero))
                                DetFields.Add(New CLS_FieldValues("num264", .SueldoVariable, ModEnums.FieldType.Numero))
                                DetFields.Add(New CLS_FieldValues("num265", .SueldoIntegrado, ModEnums.FieldType.Numero))
                                DetFields.Add(New CLS_FieldValues("num266", .SueldoIntReal, ModEnums.FieldType.Numero))
                                DetFields.Add(New CLS_FieldValues("fha476", .Fecha, ModEnums.FieldType.Fecha))
                            End With
                            Dets.Add(DetFields)
                        Next
                        ' .Id refers to EntityObject, because the outer With block is still open
                        ' at this point.
                        Return UpdateinBook(BookName, Fields, Dets, .Id, db.CONFIG.SystemConnectionString)
                    End With
                Else
                    Throw New Exception("No recibí un parámetro valido para UltimoMovimiento.")
                End If
            Catch ex As Exception
                Dim MsgErr As String = String.Format("CLS_UltimoMovimientoDAL.Update: {0}", ex.Message)
                Console.WriteLine(MsgErr)
                Throw New Exception(MsgErr)
            End Try
        End Function

    End Class

End Namespace
