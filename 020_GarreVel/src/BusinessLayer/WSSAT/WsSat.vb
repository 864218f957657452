' Checks each receipt's status with the SAT CFDI query service and reports progress through
' Callback, which must be assigned before Recibos is called. Recibos fires INITWS, then a PROCESWS
' event for each receipt, and finally PROCESWSFIN. When a status comes back for a receipt, it also
' fires PROCESWSUPDATE. CheckEstatus gets the status from EstatusAnteSAT and stores any non-empty
' status through ReciboBAL.
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports GarreVel.EntityObjects.WSSAT
Imports GarreVel.BusinessLayer
Namespace BusinessLayer.WSSAT
    Public Class WsSat
        Public Callback As CLS_BackgroundCallBack
        Dim ReciboBAL As CLS_ReciboNomina_BAL = New CLS_ReciboNomina_BAL
        Public Sub Recibos(ReciboList As List(Of WsSatEstatus))
            ' With 4 receipts each step is worth 25, so progress reads 0, 25, 50 and 75 before
            ' each query. An empty list gives Infinity here, but the loop never uses it, and only
            ' INITWS and PROCESWSFIN fire.
            Dim AvanceGrado = 100 / ReciboList.Count
            Dim i As Integer = 0
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INITWS"})
            For Each Recibo In ReciboList
                Dim AvanceSnd As New CLS_BackgroundResponseInfo
                With AvanceSnd
                    .StepCustom = "PROCESWS"
                    .MssgDet = $" SAT UUID: {Recibo.UUID}"
                    ' Progress is computed before the receipt is processed, so this step never
                    ' sends 100.
                    .IntValue = CInt(AvanceGrado * i)
                End With
                Callback.FireEvent(AvanceSnd)
                Dim EstatusFinSat = CheckEstatus(Recibo.RFCEmisor, Recibo.RFCReceptor, Recibo.Total, Recibo.UUID)
                ' In this step IntValue carries the receipt's row, not a percentage. A failed query
                ' (empty status) is not reported, so the row keeps the status it showed.
                If Not String.IsNullOrEmpty(EstatusFinSat) Then Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROCESWSUPDATE", .MssgDet = EstatusFinSat, .IntValue = Recibo.Row})
                i += 1
                Continue For
            Next
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROCESWSFIN"})
        End Sub
        Private Function CheckEstatus(RFCEmisor As String, RFCReceptor As String, Total As Double, UUID As String) As String
            Dim estatus = EstatusAnteSAT(RFCEmisor, RFCReceptor, Total, UUID)
            ' The status is stored only when it is not empty.
            If Not String.IsNullOrEmpty(estatus) Then ReciboBAL.EstatusRecibo(estatus, UUID)
            Return estatus
        End Function
        Private Function EstatusAnteSAT(RFCEmisor As String, RFCReceptor As String, Total As Double, UUID As String) As String
            Dim Status As String = ""
            Try
                ' Sets TLS 1.2 on the process-wide ServicePointManager before every query, so it
                ' also applies to later connections elsewhere in the process.
                Net.ServicePointManager.SecurityProtocol =
                Net.SecurityProtocolType.Tls12
                Using ConsultaCFDI As New consultaqr.ConsultaCFDIServiceClient
                    ' A Total of 1234.5 is sent as "1234.500000". An & in either RFC is escaped as
                    ' &amp; before it is sent.
                    Dim kparam = String.Format("?re={0}&rr={1}&tt={2}&id={3}", RFCEmisor.Replace("&", "&amp;"), RFCReceptor.Replace("&", "&amp;"), Convert.ToDecimal(Total).ToString("F6"), UUID)
                    Dim result = ConsultaCFDI.Consulta(kparam)
                    If result IsNot Nothing Then
                        ' Normalised to trimmed upper case before it is stored and reported.
                        Status = result.Estado.Trim.ToUpper
                    Else
                        Status = ""
                    End If
                End Using
            Catch ex As Exception
                ' Any exception from creating the client or from the query is traced and turns
                ' into an empty status.
                Global.System.Diagnostics.Trace.TraceError(ex.ToString())
            End Try
            Return Status
        End Function
    End Class
End Namespace
