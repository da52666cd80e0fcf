' A WCF client proxy for a SOAP license-validation service. It derives from ClientBase over the
' ValidateLicenseSvcSoap contract and passes each call to the channel that the base class opens.
' The constructors differ only in how the endpoint is chosen. Callers send a contract id and get
' the service's reply as a DataTable, either blocking or as a Task.
Namespace ServiceReference1
    
    ''' <summary>
    ''' DebuggerStepThrough keeps the debugger from stepping into these pass-through members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ValidateLicenseSvcSoapClient
        Inherits System.ServiceModel.ClientBase(Of ObnoRo.ServiceReference1.ValidateLicenseSvcSoap)
        Implements ObnoRo.ServiceReference1.ValidateLicenseSvcSoap
        
        ''' <summary>
        ''' Uses the single endpoint configured for the contract; ClientBase throws if the
        ''' configuration has none or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding from the named configuration entry but replaces its address with this
        ''' one.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file, since the caller supplies both the binding and the address.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Blocks until the service replies; communication and SOAP faults are raised as exceptions
        ''' from the channel.
        ''' </summary>
        Public Function ValidateLicense(ByVal contractId As String) As System.Data.DataTable Implements ObnoRo.ServiceReference1.ValidateLicenseSvcSoap.ValidateLicense
            Return MyBase.Channel.ValidateLicense(contractId)
        End Function
        
        Public Function ValidateLicenseAsync(ByVal contractId As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements ObnoRo.ServiceReference1.ValidateLicenseSvcSoap.ValidateLicenseAsync
            Return MyBase.Channel.ValidateLicenseAsync(contractId)
        End Function
    End Class
End Namespace
