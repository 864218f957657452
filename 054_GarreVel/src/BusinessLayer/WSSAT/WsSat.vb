' Checks the status of each listed item against the ConsultaCFDIService query service and reports
' progress through a background callback. Recibos fires INITWS, then for each item a PROCESWS
' progress event, and calls CheckEstatus. CheckEstatus queries through EstatusAnteSAT and saves
' any non-empty status through ReciboBAL, after which Recibos fires PROCESWSUPDATE. PROCESWSFIN
' ends the run. Callback must be assigned before Recibos is called.
Imports System.Net
Imports LORVAVEX.MINETRA.BussinesLogic.GeoComercial
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports GarreVel.EntityObjects.WSSAT

Namespace BusinessLayer.WSSAT

    Public Class WsSat

        Public Callback As CLS_BackgroundCallBack
        Private ReciboBAL As CLS_ReciboNomina_BAL

        Public Sub New()
            ReciboBAL = New CLS_ReciboNomina_BAL
        End Sub

        Public Sub Recibos(ByVal ReciboList As List(Of WsSatEstatus))

            ' Progress step per item: with 4 items this is 25, so the reported values are 0, 25,
            ' 50 and 75, and the last item never reports 100. An empty list gives Double infinity
            ' rather than an exception, and only INITWS and PROCESWSFIN fire.
            Dim percent As Double = 100 / (ReciboList.Count)
            Dim i As Integer = 0

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "INITWS"})

            For Each ReciboWSSAT As WsSatEstatus In ReciboList
                Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROCESWS",
                                                                        .MssgDet = $" SAT UUID: {ReciboWSSAT.UUID}",
                                                                        .IntValue = Convert.ToInt32(Math.Round(percent * i))})
                Dim Estatus As String = CheckEstatus(ReciboWSSAT.RFCEmisor, ReciboWSSAT.RFCReceptor, CDbl(ReciboWSSAT.Total), ReciboWSSAT.UUID)

                ' An empty status means the query failed or had no reply, so that row gets no
                ' update event.
                If Not String.IsNullOrEmpty(Estatus) Then
                    ' Here IntValue carries the item's Row rather than a percentage.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROCESWSUPDATE",
                                                                                            .MssgDet = Estatus,
                                                                                            .IntValue = ReciboWSSAT.Row})
                End If

                i += 1
            Next

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROCESWSFIN"})

        End Sub

        Private Function CheckEstatus(ByVal RFCEmisor As String, ByVal RFCReceptor As String, ByVal Total As Double, ByVal UUID As String) As String
            Dim EstatusSAT As String = EstatusAnteSAT(RFCEmisor, RFCReceptor, Total, UUID)
            If Not String.IsNullOrEmpty(EstatusSAT) Then
                ReciboBAL.EstatusRecibo(EstatusSAT, UUID)
            End If
            Return EstatusSAT
        End Function

        Private Function EstatusAnteSAT(ByVal RFCEmisor As String, ByVal RFCReceptor As String, ByVal Total As Double, ByVal UUID As String) As String

            ' Any exception or null reply leaves this empty, and CheckEstatus then neither saves
            ' nor reports it.
            Dim status As String = ""

            Try
                ' This setting is process-wide and also applies to every later connection in the
                ' process.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                Using conAnteSat As New consultaqr.ConsultaCFDIServiceClient
                    ' Ampersands in the RFC values are escaped, since a bare & separates the
                    ' fields. The total has six decimals, so 1234.5 becomes 1234.500000.
                    Dim query As String = $"?re={RFCEmisor.Replace("&", "&amp;")}&rr={RFCReceptor.Replace("&", "&amp;")}&tt={Convert.ToDecimal(Total).ToString("F6")}&id={UUID}"

                    Dim ResultadoSAT As LORVAVEX.MINETRA.Satelites.Facturak.ConsultaCFDI.Acuse = conAnteSat.Consulta(query)

                    If ResultadoSAT IsNot Nothing Then

                        ' A null Estado becomes empty; otherwise the value is normalized, so "
                        ' Vigente " becomes VIGENTE.
                        status = If(ResultadoSAT.Estado, "").Trim.ToUpper
                    End If

                End Using

            Catch ex As Exception

            End Try

            Return status

        End Function

    End Class

End Namespace
