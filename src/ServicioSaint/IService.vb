Option Strict On
Option Explicit On


Namespace ServicioSaint
    
    ''' <summary>
    ''' WCF service contract; ConfigurationName is the name that a client endpoint in the
    ''' application configuration must use to bind to this interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ServicioSaint.IService")>  _
    Public Interface IService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/GetLicenseBySerial", ReplyAction:="http://tempuri.org/IService/GetLicenseBySerialResponse")>  _
        Function GetLicenseBySerial(ByVal serial As String, ByVal apikey As String) As String
        
        ''' <summary>
        ''' Uses the same Action and ReplyAction as GetLicenseBySerial, so both map to one SOAP
        ''' operation and differ only in being blocking or Task-based.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/GetLicenseBySerial", ReplyAction:="http://tempuri.org/IService/GetLicenseBySerialResponse")>  _
        Function GetLicenseBySerialAsync(ByVal serial As String, ByVal apikey As String) As System.Threading.Tasks.Task(Of String)
    End Interface
    
End Namespace
