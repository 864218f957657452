' Stand-in del cliente WCF del servicio de SAT "ConsultaCFDIService" (consulta del estado de un CFDI) y de su
' respuesta Acuse (Facturak.ConsultaCFDI). Aquí no hay servicio de SAT: Consulta no responde (Nothing), y
' WsSat guarda el estado vacío, como cuando el servicio no contesta.
Namespace consultaqr
    Public Class ConsultaCFDIServiceClient
        Implements IConsultaCFDIService, IDisposable

        Public Function Consulta(ByVal expresionImpresa As String) As LORVAVEX.MINETRA.Satelites.Facturak.ConsultaCFDI.Acuse Implements IConsultaCFDIService.Consulta
            Return Nothing
        End Function

        Public Function ConsultaAsync(ByVal expresionImpresa As String) As System.Threading.Tasks.Task(Of LORVAVEX.MINETRA.Satelites.Facturak.ConsultaCFDI.Acuse) Implements IConsultaCFDIService.ConsultaAsync
            Return System.Threading.Tasks.Task.FromResult(Consulta(expresionImpresa))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Global.LORVAVEX.MINETRA.Satelites.Facturak.ConsultaCFDI
    ''' <summary>Respuesta de SAT: lo que WsSat lee de ella (Estado).</summary>
    Public Class Acuse
        Public Property Estado As String
    End Class
End Namespace
