' Declares the client-side contract for a remote service with four operations, each taking plain
' string or date arguments and returning a string. Every operation appears twice: as a blocking
' call, and as a Begin/End pair. The caller starts a request with Begin, gets an IAsyncResult, and
' must pass that same result to the matching End call to get the reply.
Option Strict On
Option Explicit On


Namespace Service
    
    ''' <summary>
    ''' ConfigurationName is the name a client endpoint in configuration uses to refer to this
    ''' contract, so changing it means changing that configuration too.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Service.IClientService"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface IClientService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IClientService/Login", ReplyAction:="http://tempuri.org/IClientService/LoginResponse")>  _
        Function Login(ByVal userName As String, ByVal PWD As String) As String
        
        ''' <summary>
        ''' AsyncPattern with the same Action and ReplyAction as Login makes this the asynchronous
        ''' form of the same message, so the service sees no difference between the two forms.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IClientService/Login", ReplyAction:="http://tempuri.org/IClientService/LoginResponse")>  _
        Function BeginLogin(ByVal userName As String, ByVal PWD As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        ''' <summary>
        ''' Has no attribute because it is paired with BeginLogin by name; it returns the reply that
        ''' Login would return.
        ''' </summary>
        Function EndLogin(ByVal result As System.IAsyncResult) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IClientService/GetTenants", ReplyAction:="http://tempuri.org/IClientService/GetTenantsResponse")>  _
        Function GetTenants(ByVal userName As String, ByVal PWD As String) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IClientService/GetTenants", ReplyAction:="http://tempuri.org/IClientService/GetTenantsResponse")>  _
        Function BeginGetTenants(ByVal userName As String, ByVal PWD As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetTenants(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Unlike the other operations, GetApps sends no user name or password, only a date.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IClientService/GetApps", ReplyAction:="http://tempuri.org/IClientService/GetAppsResponse")>  _
        Function GetApps(ByVal updateTime As Date) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IClientService/GetApps", ReplyAction:="http://tempuri.org/IClientService/GetAppsResponse")>  _
        Function BeginGetApps(ByVal updateTime As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndGetApps(ByVal result As System.IAsyncResult) As String
        
        ''' <summary>
        ''' Action strings are compared exactly, so the lower-case gotoUrl spelling here must match
        ''' the service's.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IClientService/gotoUrl", ReplyAction:="http://tempuri.org/IClientService/gotoUrlResponse")>  _
        Function gotoUrl(ByVal userName As String, ByVal PWD As String, ByVal url As String) As String
        
        <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IClientService/gotoUrl", ReplyAction:="http://tempuri.org/IClientService/gotoUrlResponse")>  _
        Function BegingotoUrl(ByVal userName As String, ByVal PWD As String, ByVal url As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        
        Function EndgotoUrl(ByVal result As System.IAsyncResult) As String
    End Interface
    
End Namespace
