' Declares a WCF service contract with one operation in two forms, blocking and task-based. Both
' forms take the expresionImpresa string and return an Acuse.
Option Strict On
Option Explicit On


Namespace consultaqr
    
    ''' <summary>
    ''' ConfigurationName is the name that client endpoint configuration uses to refer to this
    ''' contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="consultaqr.IConsultaCFDIService")>  _
    Public Interface IConsultaCFDIService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IConsultaCFDIService/Consulta", ReplyAction:="http://tempuri.org/IConsultaCFDIService/ConsultaResponse")>  _
        Function Consulta(ByVal expresionImpresa As String) As LORVAVEX.MINETRA.Satelites.Facturak.ConsultaCFDI.Acuse
        
        ''' <summary>
        ''' This method shares Consulta's Action and ReplyAction, so WCF treats the two methods as
        ''' one operation and a caller may use either.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IConsultaCFDIService/Consulta", ReplyAction:="http://tempuri.org/IConsultaCFDIService/ConsultaResponse")>  _
        Function ConsultaAsync(ByVal expresionImpresa As String) As System.Threading.Tasks.Task(Of LORVAVEX.MINETRA.Satelites.Facturak.ConsultaCFDI.Acuse)
    End Interface
    
End Namespace
