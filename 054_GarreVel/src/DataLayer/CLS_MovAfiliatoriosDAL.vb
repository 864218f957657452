' Reads and writes one affiliation-movement document stored as a "book": one header row and any
' number of detail rows, linked by num_doc. GetEntityObject looks up the header and detail table
' names from the book name at run time. It queries both tables and maps their columns onto a
' CLS_MovAfiliatoriosInfo and its Detalle list. Insert and Update go the other way: they pack the
' same columns into CLS_FieldValues lists, one for the header and one per detail row, and pass
' them to Functions under BookName. Every method uses CONFIG.SystemConnectionString and rethrows
' any failure with the class and method name in front of the message.
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace DataLayer
    ''' <summary>
    ''' Holds no instance state, only constants, so each call stands alone and any instance can
    ''' serve any caller.
    ''' </summary>
    Public Class CLS_MovAfiliatoriosDAL

#Region "Atributos"

        ''' <summary>
        ''' Every method passes this name to Functions to find the tables or the book to write, so
        ''' changing it sends all reads and writes to a different book.
        ''' </summary>
        Public Const BookName = "Mov Afiliatorios"
        Public Const SubSetName = "SubSet-Mov Afiliatorios"
        Public Const HeaderTableName = "dbENC89"
        Public Const DetailTableName = "dbDET89"

#End Region

#Region "Métodos Públicos"

        ''' <summary>
        ''' Returns an object even when no header row matches num_doc = Id: the header properties
        ''' keep their constructor values and the detail query still runs, so a missing document is
        ''' not reported as an error.
        ''' </summary>
        Public Function GetEntityObject(Id As Integer) As CLS_MovAfiliatoriosInfo

            Try
                ' Each call resolves the physical names again, so reads follow whatever tables are
                ' currently configured for this book.
                Dim header As String = Functions.GetHeaderTableName(BookName, CONFIG.SystemConnectionString)
                Dim detail As String = Functions.GetDetailTableName(BookName, CONFIG.SystemConnectionString)

                ' Id is an Integer, so the interpolated filter is always a bare number; if several
                ' header rows match, only the first one returned is used.
                Dim dt As DataTable = SqlHelper.ExecuteDatatable($"Select * from {header} where num_doc = {Id}", _
                                                                 CONFIG.SystemConnectionString)
                Dim result As New CLS_MovAfiliatoriosInfo
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    With result
                        ' Any null header column becomes an empty string.
                        .Id = IIf(IsDBNull(dt.Rows(0)("Num_Doc")), "", dt.Rows(0)("Num_Doc"))
                        .Nombre = IIf(IsDBNull(dt.Rows(0)("txt170")), "", dt.Rows(0)("txt170"))
                        .ClaveTrabajador = IIf(IsDBNull(dt.Rows(0)("cve139")), "", dt.Rows(0)("cve139"))
                        .ApellidoPaterno = IIf(IsDBNull(dt.Rows(0)("txt230")), "", dt.Rows(0)("txt230"))
                        .ApellidoMaterno = IIf(IsDBNull(dt.Rows(0)("txt231")), "", dt.Rows(0)("txt231"))
                        .ClaveEmpresa = IIf(IsDBNull(dt.Rows(0)("clave_empresa")), "", dt.Rows(0)("clave_empresa"))
                    End With
                End If

                ' The num_doc>0 term means Id = 0 or below returns no detail rows: for Id = 0,
                ' num_doc>0 and num_doc=0 can never both hold.
                dt = SqlHelper.ExecuteDatatable($"select * from {detail} where (num_doc>0)and(num_doc={Id})", CONFIG.SystemConnectionString)
                Dim Renglones As New List(Of CLS_MovAfiliatoriosDETInfo)
                Dim registro As CLS_MovAfiliatoriosDETInfo
                ' When there are no detail rows, Detalle is left exactly as the constructor
                ' created it, and rows that are found are appended in whatever order the query
                ' returns them.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    For Each row As DataRow In dt.Rows
                        registro = New CLS_MovAfiliatoriosDETInfo
                        ' Every null detail column falls back to 0, except the description text, which falls back to empty.
                        registro.Fecha = IIf(IsDBNull(row("fha188")), 0, row("fha188"))
                        registro.FechaIMSS = IIf(IsDBNull(row("fha189")), 0, row("fha189"))
                        registro.Movimiento = IIf(IsDBNull(row("cve144")), 0, row("cve144"))
                        registro.Baja = IIf(IsDBNull(row("cve145")), 0, row("cve145"))
                        registro.DescripcionBaja = IIf(IsDBNull(row("txt190")), "", row("txt190"))
                        registro.Diario = IIf(IsDBNull(row("num102")), 0, row("num102"))
                        registro.Variable = IIf(IsDBNull(row("num103")), 0, row("num103"))
                        registro.Integrado = IIf(IsDBNull(row("num104")), 0, row("num104"))
                        registro.IntegradoReal = IIf(IsDBNull(row("num105")), 0, row("num105"))
                        registro.DiarioIntegradoInfonavit = IIf(IsDBNull(row("num272")), 0, row("num272"))
                        registro.Periodo = IIf(IsDBNull(row("cve347")), 0, row("cve347"))
                        registro.ClasificacionBaja = IIf(IsDBNull(row("cve352")), 0, row("cve352"))
                        registro.TipoMovimiento = IIf(IsDBNull(row("cve355")), 0, row("cve355"))
                        registro.TipoSueldo = IIf(IsDBNull(row("tipo_sueldo")), 0, row("tipo_sueldo"))
                        registro.RegPat = IIf(IsDBNull(row("reg_pat")), 0, row("reg_pat"))
                        registro.GEN_IDSE = IIf(IsDBNull(row("GEN_IDSE")), 0, row("GEN_IDSE"))
                        registro.Lote = IIf(IsDBNull(row("LOTE")), 0, row("LOTE"))
                        registro.FechaLote = IIf(IsDBNull(row("FECHA_LOTE")), 0, row("FECHA_LOTE"))
                        ' Each DataRow becomes its own new detail object, so no entries in Detalle
                        ' share state.
                        result.Detalle.Add(registro)
                    Next
                End If
                Return result

            Catch ex As Exception
                ' Only the message survives the rethrow; the inner exception's type and stack are
                ' dropped, so callers see a plain Exception with this prefix in front of the
                ' original message.
                Dim msg$ = $"CLS_MovAfiliatoriosDAL.GetEntityObject: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Sends no num_doc value; the Integer returned is whatever Functions.InsertinBook reports
        ''' for the new book entry.
        ''' </summary>
        Public Function Insert(ByVal EntityObject As CLS_MovAfiliatoriosInfo) As Integer

            Try
                If Not EntityObject Is Nothing Then
                    ' These column names must match the ones GetEntityObject reads, or a saved
                    ' record will not load back into the same properties.
                    Dim _fields As New List(Of CLS_FieldValues)
                    With EntityObject
                        _fields.Add(New CLS_FieldValues("txt170", .Nombre, FieldType.Texto))
                        _fields.Add(New CLS_FieldValues("cve139", .ClaveTrabajador, FieldType.Clave))
                        _fields.Add(New CLS_FieldValues("txt230", .ApellidoPaterno, FieldType.Texto))
                        _fields.Add(New CLS_FieldValues("txt231", .ApellidoMaterno, FieldType.Texto))
                        _fields.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, FieldType.Clave))
                    End With

                    ' Builds one inner list per Detalle entry, in list order; an empty Detalle
                    ' gives an empty outer list while the header fields are still sent.
                    Dim _Dfields As New List(Of List(Of CLS_FieldValues))
                    For Each det As CLS_MovAfiliatoriosDETInfo In EntityObject.Detalle
                        Dim _row As New List(Of CLS_FieldValues)
                        With det
                            ' The FieldType tag goes with each value into Functions, so when a
                            ' column's type changes, its tag here and in Update must change
                            ' together.
                            _row.Add(New CLS_FieldValues("fha188", .Fecha, FieldType.Fecha))
                            _row.Add(New CLS_FieldValues("fha189", .FechaIMSS, FieldType.Fecha))
                            _row.Add(New CLS_FieldValues("cve144", .Movimiento, FieldType.Clave))
                            _row.Add(New CLS_FieldValues("cve145", .Baja, FieldType.Clave))
                            _row.Add(New CLS_FieldValues("txt190", .DescripcionBaja, FieldType.Texto))
                            _row.Add(New CLS_FieldValues("num102", .Diario, FieldType.Numerico))
                            _row.Add(New CLS_FieldValues("num103", .Variable, FieldType.Numerico))
                            _row.Add(New CLS_FieldValues("num104", .Integrado, FieldType.Numerico))
                            _row.Add(New CLS_FieldValues("num105", .IntegradoReal, FieldType.Numerico))
                            _row.Add(New CLS_FieldValues("num272", .DiarioIntegradoInfonavit, FieldType.Numerico))
                            _row.Add(New CLS_FieldValues("cve347", .Periodo, FieldType.Clave))
                            _row.Add(New CLS_FieldValues("cve352", .ClasificacionBaja, FieldType.Clave))
                            _row.Add(New CLS_FieldValues("cve355", .TipoMovimiento, FieldType.Clave))
                            _row.Add(New CLS_FieldValues("tipo_sueldo", .TipoSueldo, FieldType.Numerico))
                            _row.Add(New CLS_FieldValues("reg_pat", .RegPat, FieldType.Texto))
                            _row.Add(New CLS_FieldValues("GEN_IDSE", .GEN_IDSE, FieldType.Texto))
                            _row.Add(New CLS_FieldValues("LOTE", .Lote, FieldType.Texto))
                            _row.Add(New CLS_FieldValues("FECHA_LOTE", .FechaLote, FieldType.Texto))
                        End With
                        _Dfields.Add(_row)
                    Next

                    ' Table names are not resolved here; InsertinBook receives only the book name
                    ' and the field lists.
                    Return Functions.InsertinBook(BookName, _fields, _Dfields, CONFIG.SystemConnectionString)
                Else
                    ' This throw is caught by the handler below, so the caller sees
                    ' "CLS_MovAfiliatoriosDAL.Insert: " followed by this text.
                    Throw New Exception("No recibí un parámetro valido para MovAfiliatorios.")
                End If
            Catch ex As Exception
                Dim msg$ = $"CLS_MovAfiliatoriosDAL.Insert: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

        ''' <summary>
        ''' Builds the same header and detail lists as Insert and adds the document's Id, so both
        ''' methods must be edited together when a column is added or renamed.
        ''' </summary>
        Public Function Update(ByVal EntityObject As CLS_MovAfiliatoriosInfo) As Integer

            Try
                If Not EntityObject Is Nothing Then
                    ' The outer With exists so that .Id on the return line resolves to
                    ' EntityObject; the inner With is over the same object.
                    With EntityObject
                        Dim _fields As New List(Of CLS_FieldValues)
                        With EntityObject
                            _fields.Add(New CLS_FieldValues("txt170", .Nombre, FieldType.Texto))
                            _fields.Add(New CLS_FieldValues("cve139", .ClaveTrabajador, FieldType.Clave))
                            _fields.Add(New CLS_FieldValues("txt230", .ApellidoPaterno, FieldType.Texto))
                            _fields.Add(New CLS_FieldValues("txt231", .ApellidoMaterno, FieldType.Texto))
                            _fields.Add(New CLS_FieldValues("clave_empresa", .ClaveEmpresa, FieldType.Clave))
                        End With

                        ' The whole current Detalle is sent on every update, not only the rows
                        ' that changed.
                        Dim _Dfields As New List(Of List(Of CLS_FieldValues))
                        For Each det As CLS_MovAfiliatoriosDETInfo In EntityObject.Detalle
                            Dim _row As New List(Of CLS_FieldValues)
                            With det
                                _row.Add(New CLS_FieldValues("fha188", .Fecha, FieldType.Fecha))
                                _row.Add(New CLS_FieldValues("fha189", .FechaIMSS, FieldType.Fecha))
                                _row.Add(New CLS_FieldValues("cve144", .Movimiento, FieldType.Clave))
                                _row.Add(New CLS_FieldValues("cve145", .Baja, FieldType.Clave))
                                _row.Add(New CLS_FieldValues("txt190", .DescripcionBaja, FieldType.Texto))
                                _row.Add(New CLS_FieldValues("num102", .Diario, FieldType.Numerico))
                                _row.Add(New CLS_FieldValues("num103", .Variable, FieldType.Numerico))
                                _row.Add(New CLS_FieldValues("num104", .Integrado, FieldType.Numerico))
                                _row.Add(New CLS_FieldValues("num105", .IntegradoReal, FieldType.Numerico))
                                _row.Add(New CLS_FieldValues("num272", .DiarioIntegradoInfonavit, FieldType.Numerico))
                                _row.Add(New CLS_FieldValues("cve347", .Periodo, FieldType.Clave))
                                _row.Add(New CLS_FieldValues("cve352", .ClasificacionBaja, FieldType.Clave))
                                _row.Add(New CLS_FieldValues("cve355", .TipoMovimiento, FieldType.Clave))
                                _row.Add(New CLS_FieldValues("tipo_sueldo", .TipoSueldo, FieldType.Numerico))
                                _row.Add(New CLS_FieldValues("reg_pat", .RegPat, FieldType.Texto))
                                _row.Add(New CLS_FieldValues("GEN_IDSE", .GEN_IDSE, FieldType.Texto))
                                _row.Add(New CLS_FieldValues("LOTE", .Lote, FieldType.Texto))
                                _row.Add(New CLS_FieldValues("FECHA_LOTE", .FechaLote, FieldType.Texto))
                            End With
                            _Dfields.Add(_row)
                        Next

                        ' Id selects the document being updated; the returned Integer comes
                        ' straight from Functions.UpdateinBook.
                        Return Functions.UpdateinBook(BookName, _fields, _Dfields, .Id, CONFIG.SystemConnectionString)
                    End With
                Else
                    ' A null argument is turned into this message, then wrapped by the catch below
                    ' with the Update prefix.
                    Throw New Exception("No recibí un parámetro valido para MovAfiliatorios.")
                End If

            Catch ex As Exception
                ' Failures inside UpdateinBook reach the caller only as this prefixed message; the
                ' exception type is not preserved.
                Dim msg$ = $"CLS_MovAfiliatoriosDAL.Update: {ex.Message}"
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try

        End Function

#End Region

    End Class
End Namespace
