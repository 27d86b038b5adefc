Namespace ServicioSaint

    ''' <summary>
    ''' Client of the licence web service. The parameterless constructor takes the endpoint named
    ''' for the contract "ServicioSaint.IService" in the configuration (App.config).
    ''' </summary>
    Public Class ServiceClient
        Inherits System.ServiceModel.ClientBase(Of IService)
        Implements IService

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function GetLicenseBySerial(ByVal serial As String, ByVal apikey As String) As String Implements IService.GetLicenseBySerial
            Return Channel.GetLicenseBySerial(serial, apikey)
        End Function

        Public Function GetLicenseBySerialAsync(ByVal serial As String, ByVal apikey As String) As System.Threading.Tasks.Task(Of String) Implements IService.GetLicenseBySerialAsync
            Return Channel.GetLicenseBySerialAsync(serial, apikey)
        End Function
    End Class

End Namespace
