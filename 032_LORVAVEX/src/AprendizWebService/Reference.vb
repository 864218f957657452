' Gives the program typed access to a remote SOAP service that returns practicante, prenomina and
' empresa data as DataTables and records synchronization status. The service contract is declared
' as an interface, and AprendizServiceClient implements it by forwarding each call to a channel
' supplied by the ClientBase base class. A caller builds a client with one of the constructors,
' which chooses the endpoint and binding, and then calls the operations. Each call blocks until
' the reply arrives or the call fails, and any error reaches the caller as an exception.
Option Strict On
Option Explicit On


Namespace AprendizWebService
    
    ''' <summary>
    ''' ConfigurationName must match the contract attribute of an endpoint element in the
    ''' application configuration, or the constructors that read configuration cannot find an
    ''' endpoint.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="AprendizWebService.IAprendizService")>  _
    Public Interface IAprendizService
        
        ''' <summary>
        ''' Each Action and ReplyAction is stated explicitly, so the service matches calls on these
        ''' strings and not on method names. Renaming a method here keeps it working only if its
        ''' Action still matches the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/GetData", ReplyAction:="http://tempuri.org/IAprendizService/GetDataResponse")>  _
        Function GetData(ByVal value As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/GetDataUsingDataContract", ReplyAction:="http://tempuri.org/IAprendizService/GetDataUsingDataContractResponse")>  _
        Function GetDataUsingDataContract(ByVal composite As CompositeType) As CompositeType
        
        ''' <summary>
        ''' The returned DataTable carries whatever columns the service sends, so code reading
        ''' columns by name depends on the service's result shape.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/GetPracticantes", ReplyAction:="http://tempuri.org/IAprendizService/GetPracticantesResponse")>  _
        Function GetPracticantes() As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/GetPrenomina", ReplyAction:="http://tempuri.org/IAprendizService/GetPrenominaResponse")>  _
        Function GetPrenomina(ByVal ClavePeriodo As String) As System.Data.DataTable
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/GetEmpresas", ReplyAction:="http://tempuri.org/IAprendizService/GetEmpresasResponse")>  _
        Function GetEmpresas() As System.Data.DataTable
        
        ''' <summary>
        ''' Each of the three SetSincronized operations takes a PracticanteId and returns an
        ''' Integer. They have distinct Actions, so each one reaches a separate service operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/SetSincronizedStatus", ReplyAction:="http://tempuri.org/IAprendizService/SetSincronizedStatusResponse")>  _
        Function SetSincronizedStatus(ByVal PracticanteId As Integer) As Integer
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/SetSincronizedStatusPracticante", ReplyAction:="http://tempuri.org/IAprendizService/SetSincronizedStatusPracticanteResponse")>  _
        Function SetSincronizedStatusPracticante(ByVal PracticanteId As Integer) As Integer
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/SetSincronizedStatusPrenomina", ReplyAction:="http://tempuri.org/IAprendizService/SetSincronizedStatusPrenominaResponse")>  _
        Function SetSincronizedStatusPrenomina(ByVal PracticanteId As Integer) As Integer
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IAprendizService/Test", ReplyAction:="http://tempuri.org/IAprendizService/TestResponse")>  _
        Function Test(ByVal ClavePeriodo As String) As String
    End Interface
    
    ''' <summary>
    ''' The debugger steps over these forwarding members instead of stopping inside them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class AprendizServiceClient
        Inherits System.ServiceModel.ClientBase(Of LORVAVEX.AprendizWebService.IAprendizService)
        Implements LORVAVEX.AprendizWebService.IAprendizService
        
        ''' <summary>
        ''' With no arguments, ClientBase looks for the single configured endpoint for this
        ''' contract. It throws if there are none, or if there is more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The remoteAddress string replaces the address from the named configuration and must be a
        ''' valid absolute URI.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Binding and address come from code here, so this constructor needs no endpoint
        ''' configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Every operation forwards to Channel, which ClientBase creates and opens on first use. If
        ''' a call faults, that channel becomes unusable, and later calls on this client fail until
        ''' a new client is built.
        ''' </summary>
        Public Function GetData(ByVal value As Integer) As String Implements LORVAVEX.AprendizWebService.IAprendizService.GetData
            Return MyBase.Channel.GetData(value)
        End Function
        
        Public Function GetDataUsingDataContract(ByVal composite As CompositeType) As CompositeType Implements LORVAVEX.AprendizWebService.IAprendizService.GetDataUsingDataContract
            Return MyBase.Channel.GetDataUsingDataContract(composite)
        End Function
        
        Public Function GetPracticantes() As System.Data.DataTable Implements LORVAVEX.AprendizWebService.IAprendizService.GetPracticantes
            Return MyBase.Channel.GetPracticantes
        End Function
        
        ''' <summary>
        ''' ClavePeriodo is passed through unchanged. Any validation of it happens in the service,
        ''' not here.
        ''' </summary>
        Public Function GetPrenomina(ByVal ClavePeriodo As String) As System.Data.DataTable Implements LORVAVEX.AprendizWebService.IAprendizService.GetPrenomina
            Return MyBase.Channel.GetPrenomina(ClavePeriodo)
        End Function
        
        Public Function GetEmpresas() As System.Data.DataTable Implements LORVAVEX.AprendizWebService.IAprendizService.GetEmpresas
            Return MyBase.Channel.GetEmpresas
        End Function
        
        Public Function SetSincronizedStatus(ByVal PracticanteId As Integer) As Integer Implements LORVAVEX.AprendizWebService.IAprendizService.SetSincronizedStatus
            Return MyBase.Channel.SetSincronizedStatus(PracticanteId)
        End Function
        
        Public Function SetSincronizedStatusPracticante(ByVal PracticanteId As Integer) As Integer Implements LORVAVEX.AprendizWebService.IAprendizService.SetSincronizedStatusPracticante
            Return MyBase.Channel.SetSincronizedStatusPracticante(PracticanteId)
        End Function
        
        Public Function SetSincronizedStatusPrenomina(ByVal PracticanteId As Integer) As Integer Implements LORVAVEX.AprendizWebService.IAprendizService.SetSincronizedStatusPrenomina
            Return MyBase.Channel.SetSincronizedStatusPrenomina(PracticanteId)
        End Function
        
        ''' <summary>
        ''' Test takes the same ClavePeriodo argument as GetPrenomina but returns a String instead
        ''' of a DataTable.
        ''' </summary>
        Public Function Test(ByVal ClavePeriodo As String) As String Implements LORVAVEX.AprendizWebService.IAprendizService.Test
            Return MyBase.Channel.Test(ClavePeriodo)
        End Function
    End Class
End Namespace
