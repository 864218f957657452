' Business layer over CLS_ReciboDAL: almost every method forwards to the single data-layer
' instance in m_ReciboDAL. That instance holds the connection string, which is read and written
' through the ConnectionString property, so the property must be set before any data call. Many
' wrappers catch an exception and throw a new Exception that carries only the original message.
' The background methods report progress to a CLS_BackgroundCallBack through StepCustom values
' such as INIT, LOADDATA, ERROR and FINISHED, and pass loaded tables in TableValue. One
' GetRecibosGenerated overload and UpdateComprobante run their own SQL through SqlHelper, and two
' methods look up the company RFC before querying.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.DataLayer
Imports LORVAVEX.MINETRA.Satelites.ReciboNETCore.EntityLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text

Namespace BusinessLayer
    Partial Public Class CLS_ReciboBAL

#Region "Attributes & Properties"
        Public Const m_BookDescription As String = ""
        Public Const m_Version As String = "4.4.7.10"
        Public Const m_BookName As String = "eRecibos"
        ''' <summary>
        ''' Created once per business object and shared by every method, so all calls on one
        ''' instance use the same data layer and connection string.
        ''' </summary>
        Private m_ReciboDAL As CLS_ReciboDAL = New CLS_ReciboDAL()

        ''' <summary>
        ''' Keeps no value of its own: the getter and setter go straight to m_ReciboDAL. The
        ''' SqlHelper calls in this class read it too, so they use the same connection as the data
        ''' layer.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return m_ReciboDAL.ConnectionString
            End Get
            Set(value As String)
                m_ReciboDAL.ConnectionString = value
            End Set
        End Property

#End Region

#Region "Constructors & Finalizers"

#End Region

#Region "Methods"

        Public Function GetAnio() As DataTable
            Try
                Return m_ReciboDAL.GetAnios()
            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' Fires INIT before the query so the listener can show a message while GetImpuestos2 runs,
        ''' then fires LOADDATA with the table and FINISHED. On failure only ERROR is fired.
        ''' GETRecibos and UpdateComprobante, by contrast, fire FINISHED from a Finally block.
        ''' </summary>
        Public Sub GetRePortImpuestos(ByVal CallBack As CLS_BackgroundCallBack, ByVal Periodo As Integer)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With
                                                {
                                                    .StepCustom = "INIT",
                                                    .MssgGral = "Consultado Recibos ",
                                                    .MssgDet = "Consultado Recibos.."
                                        })
                Dim table As DataTable = m_ReciboDAL.GetImpuestos2(Periodo)
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADDATA", .TableValue = table})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With
                                               {
                                                   .StepCustom = "ERROR",
                                                   .MssgError = ex.Message
                                       })

            End Try
        End Sub


        ''' <summary>
        ''' Has no Try block, so any exception from the data layer reaches the caller unchanged.
        ''' </summary>
        Public Function DepurateTable() As Boolean

            Return m_ReciboDAL.DepurateTable()

        End Function
        Public Function GetEntityObjects() As List(Of CLS_ReciboInfo)

            Try
                Return m_ReciboDAL.GetEntityObjects()
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Maps a single DataRow through the data layer without a Try block.
        ''' </summary>
        Public Function GetEntityObjects(ByVal Row As DataRow) As CLS_ReciboInfo

            Return m_ReciboDAL.GetEntityObjects(Row)

        End Function

        ''' <summary>
        ''' Overload resolution picks this list-returning version when the argument is typed
        ''' Integer.
        ''' </summary>
        Public Function GetEntityObjects(ByVal IdBitacora As Integer) As List(Of CLS_ReciboInfo)

            Try
                Return m_ReciboDAL.GetEntityObjects(IdBitacora)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Chosen over the Integer overload only when the argument's static type is Object or
        ''' another type that widens to Object rather than to Integer. It then returns a DataTable
        ''' instead of a list.
        ''' </summary>
        Public Function GetEntityObjects(ByVal IdBitacora As Object) As DataTable

            Try
                Return m_ReciboDAL.GetEntityObjects(IdBitacora)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' An Id above zero marks an existing record: it is updated and its own Id is returned.
        ''' Otherwise the record is inserted and the value from Insert is returned. For example, Id
        ''' 15 updates and returns 15, while Id 0 inserts. A Nothing argument skips both branches
        ''' and returns 0.
        ''' </summary>
        Public Function Save(ByVal m_ReciboInfo As CLS_ReciboInfo) As Integer

            Try

                If m_ReciboInfo IsNot Nothing Then

                    If m_ReciboInfo.Id > 0 Then
                        m_ReciboDAL.Update(m_ReciboInfo)
                        Return m_ReciboInfo.Id
                    Else
                        Return m_ReciboDAL.Insert(m_ReciboInfo)
                    End If

                End If

            Catch ex As Exception

                Throw New Exception(ex.Message)

            End Try

            Return 0

        End Function

        ''' <summary>
        ''' Counts every update, but counts an insert only when Insert returns more than zero, and
        ''' skips Nothing entries. For example, a list of Id 7, a new record whose Insert returns
        ''' 42, and Nothing gives 2. A Nothing list fails in For Each and is rethrown as Exception.
        ''' Records saved before a failure are not undone here.
        ''' </summary>
        Public Function Save(ByVal m_ReciboInfoList As List(Of CLS_ReciboInfo)) As Integer

            Try

                Dim count As Integer = 0

                For Each m_ReciboInfo As CLS_ReciboInfo In m_ReciboInfoList

                    If m_ReciboInfo IsNot Nothing Then

                        If m_ReciboInfo.Id > 0 Then
                            m_ReciboDAL.Update(m_ReciboInfo)
                            count += 1
                        Else
                            If m_ReciboDAL.Insert(m_ReciboInfo) > 0 Then count += 1
                        End If

                    End If

                Next

                Return count

            Catch ex As Exception

                Throw New Exception(ex.Message)

            End Try

            Return 0

        End Function


        Public Function Delete(ByVal Id As Integer) As Integer

            Try
                Return m_ReciboDAL.Delete(Id)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Turns an empty result into Nothing, so callers need to check only for Nothing.
        ''' </summary>
        Public Function GetRecibosGenerated(ByVal Mes As Integer, ByVal Anio As Integer) As DataTable
            Try

                Dim result As DataTable = m_ReciboDAL.GetRecibosGenerated(Mes, Anio)

                If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                    Return result
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function

        Public Function GetRecibosBySeriesFolios(ByVal SeriesFolios As String) As DataTable

            Return m_ReciboDAL.GetRecibosBySeriesFolios(SeriesFolios)

        End Function

        Public Function UpdateEmail(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, ByVal Email As String) As Integer

            Return m_ReciboDAL.UpdateEmail(ComprobanteId, ComprobanteBookId, Email)

        End Function

        ''' <summary>
        ''' Builds its own query instead of calling the data layer. It keeps rows paid on the given
        ''' day whose ComprobanteId and ComprobanteBookId are positive, whose Procesado is 1 and
        ''' whose NUM_DOC is positive, and it returns Nothing when none match.
        ''' </summary>
        Public Function GetRecibosGenerated(ByVal Dia As Integer, ByVal Mes As Integer, ByVal Año As Integer) As DataTable

            Dim result As New DataTable

            Try

                Dim SQL As New StringBuilder

                SQL.AppendLine("Select NumEmpleado, Series_Folios, Total, ComprobanteId,")
                SQL.AppendLine("ComprobanteBookId ,ConceptoPago,  IsInGuardata, IsCanceled , ClaveNomina")
                ' The format indices are reversed relative to the argument order: Dia fills {0} in
                ' the DAY test, Mes fills {1} and Año fills {2} in the YEAR test. Swapping the
                ' arguments would silently filter on the wrong parts of FechaPago.
                SQL.AppendLine(String.Format("from eRecibos  where YEAR(FechaPago) = '{2}' and MONTH (FechaPago) = '{1}' and DAY (FechaPago) = '{0}'  ", Dia, Mes, Año))
                SQL.AppendLine("and (comprobanteid is not null and comprobanteid >  0) ")
                SQL.AppendLine("and (comprobantebookid is not null and comprobantebookid > 0) ")
                SQL.AppendLine("and (procesado is not null and Procesado = 1) ")
                ' The GROUP BY lists every selected column, so identical rows collapse into one,
                ' as with DISTINCT.
                SQL.AppendLine("and (NUM_DOC > 0)  group by NumEmpleado, Series_Folios, Total, ComprobanteId, ")
                SQL.AppendLine("ComprobanteBookId, ConceptoPago,  IsInGuardata, IsCanceled, ClaveNomina")

                ' Runs against the ConnectionString property, which is the data layer's connection
                ' string.
                result = SqlHelper.ExecuteDatatable(SQL.ToString(), ConnectionString)

                If result IsNot Nothing AndAlso result.Rows.Count > 0 Then

                    ' The added Boolean column starts as DBNull in every row and is set to True
                    ' only where IsInGuardata is not null and equals 1. Other rows keep DBNull
                    ' rather than False.
                    Dim EnGuardataColumn As New DataColumn("EnGuardata", GetType(Boolean))
                    result.Columns.Add(EnGuardataColumn)
                    For Each lRow As DataRow In result.Rows
                        If IsDBNull(lRow("IsInGuardata")) = False Then
                            If lRow("IsInGuardata") = 1 Then
                                lRow("EnGuardata") = True
                            End If
                        End If

                    Next

                    Return result

                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function
        Public Function SetCancelledRecibo(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer, ByVal RFC As String) As Integer
            Return m_ReciboDAL.SetCancelledRecibo(ComprobanteId, ComprobanteBookId, RFC)
        End Function

        Public Function SetIsInGuardata(ByVal ComprobanteId As Integer, ByVal ComprobanteBookId As Integer) As Integer

            Return m_ReciboDAL.SetIsInGuardata(ComprobanteId, ComprobanteBookId)

        End Function
        ''' <summary>
        ''' CDate parses both strings with the current culture before the data layer is called. An
        ''' unparsable value throws InvalidCastException here.
        ''' </summary>
        Public Function CreateQrCodesxDates(ByVal FechaInicial As String, ByVal FechaFinal As String) As Boolean

            Return m_ReciboDAL.CreateQrCodesxDates(CDate(FechaInicial), CDate(FechaFinal))

        End Function

        ''' <summary>
        ''' Needs the company RFC from CLS_CompaniaBAL.GetCompaniaInfo. When that returns Nothing,
        ''' no query runs and the method returns Nothing.
        ''' </summary>
        Public Function GetComprobantesFromCFDI(ByVal Folio As String) As DataTable

            Try

                Dim m_CompaniaBAL As CLS_CompaniaBAL = New CLS_CompaniaBAL()

                Dim m_CompaniaInfo As CLS_CompaniaInfo = New CLS_CompaniaInfo()

                m_CompaniaInfo = m_CompaniaBAL.GetCompaniaInfo()

                If m_CompaniaInfo IsNot Nothing Then
                    Return m_ReciboDAL.GetComprobantesFromCFDI(m_CompaniaInfo.Rfc, Folio)
                End If

            Catch ex As Exception

                Throw New Exception(ex.Message)

            End Try

            Return Nothing

        End Function

        ''' <summary>
        ''' Every filter is passed to the data layer as a string, unchanged.
        ''' </summary>
        Public Function GetRecibosTimbrados(ByVal Tipo As String, ByVal Empresa As String, ByVal Sucursal As String, ByVal TipoNomina As String, ByVal Periodo As String, ByVal FechaInicio As String, ByVal FechaFinal As String, ByVal origen As String) As DataTable

            Try
                Return m_ReciboDAL.GetRecibosTimbrados(Tipo, Empresa, Sucursal, TipoNomina, Periodo, FechaInicio, FechaFinal, origen)
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function

        Public Function GetRecibosIdGuardata() As Integer

            Try
                Return m_ReciboDAL.GetRecibosIdGuardata()
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

        End Function
        Public Function GETYearRecibo() As DataTable
            Try
                Return m_ReciboDAL.GetYearsComprobante()
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Looks up cancelled receipts for the company RFC, builds a quoted, comma-separated UUID
        ''' list from them, and only then asks the data layer for the matching book and comprobante
        ''' ids in the given year and month. With no cancelled receipts, LOADDATA carries an empty
        ''' DataTable. FINISHED is fired from Finally, so it follows ERROR as well.
        ''' </summary>
        Public Function GETRecibos(ByVal CallBack As CLS_BackgroundCallBack, ByVal Year As Integer, ByVal Month As Integer, ByVal ConnectionString As String) As Object
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With
                                                {
                                                    .StepCustom = "INIT",
                                                    .MssgGral = "Verificando",
                                                    .MssgDet = "Este proceso puede demorar varios minutos ..."
                                        })
                Dim Table As New DataTable
                Dim UUIDS As String = String.Empty
                Dim m_CompaniaBAL As New CLS_CompaniaBAL
                Dim m_companiaInfo As New CLS_CompaniaInfo
                Dim RecibosCancelados As DataTable
                m_companiaInfo = m_CompaniaBAL.GetCompaniaInfo
                ' The ConnectionString parameter shadows the class property, so this lookup uses
                ' the caller's string while the other data-layer calls use m_ReciboDAL's own. If
                ' GetCompaniaInfo returns Nothing, reading Rfc throws and ends in ERROR.
                RecibosCancelados = m_ReciboDAL.GetRecibosCancelados(ConnectionString, m_companiaInfo.Rfc)

                If RecibosCancelados IsNot Nothing AndAlso RecibosCancelados.Rows.Count > 0 Then

                    For Each _row As DataRow In RecibosCancelados.Rows
                        ' Each UUID is wrapped in single quotes with any embedded quote doubled,
                        ' and a comma precedes every entry after the first. For example, A and O'B
                        ' become 'A','O''B'.
                        If String.IsNullOrEmpty(UUIDS) Then
                            UUIDS += String.Format("'{0}'", Convert.ToString(_row("UUID")).Replace("'", "''"))
                        Else
                            UUIDS += String.Format(",'{0}'", Convert.ToString(_row("UUID")).Replace("'", "''"))
                        End If
                    Next
                End If
                If Not String.IsNullOrEmpty(UUIDS) Then
                    Table = m_ReciboDAL.GetIdBookandIdComprobantesRecibos(Year, Month, UUIDS)
                End If
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADDATA", .TableValue = Table})

            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With
                                               {
                                                   .StepCustom = "ERROR",
                                                   .MssgError = ex.Message
                                       })
            Finally
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
            End Try
        End Function
        Public Function UpdateComprobante(ByVal CallBack As CLS_BackgroundCallBack, ByVal Year As Integer, ByVal Month As Integer, ByVal UUIDS As String) As Object
            Try

                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "INIT", .MssgGral = "sincronizado", .MssgDet = "Este proceso puede demorar varios minutos ..."})
                SqlHelper.ExecuteNonQuery(My.Resources.CANCELACIONRECIBO.ToString.Replace("@YEAR", CStr(Year)).Replace("@MONTH", CStr(Month)).Replace("UuidCancelados", UUIDS).ToString, ConnectionString, 9999)

            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
            Finally
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
            End Try
        End Function
#End Region


    End Class

End Namespace
