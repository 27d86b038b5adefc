''' <summary>
''' Answer of the last licence web service query, read by Licencia as ApiSaint.StatusConsulta etc.
''' </summary>
Class RespuestaApiSaint
    ''' <summary>"0" when the call succeeded, "1" when it failed.</summary>
    Public Property StatusConsulta As String = ""
    Public Property StatusLic As String = ""
    Public Property FechaExp As String = ""
    Public Property Mensaje As String = ""
End Class

Module ApiSaintWeb

    Public ApiSaint As New RespuestaApiSaint
    ''' <summary>
    ''' The service's expiry as yyyy-MM-dd (it goes into the space-separated local record), "" when
    ''' the call failed or gave no date.
    ''' </summary>
    Public Api_ExpLIc As String = ""

    ''' <summary>
    ''' Asks the licence web service about a licence, with My.Settings.ApiKeySaint as key, and
    ''' returns the text to show the user. The endpoint comes from App.config.
    ''' </summary>
    Public Function ConsultarApiSaint(ByVal Licencia As String) As String
        ApiSaint = New RespuestaApiSaint
        Api_ExpLIc = ""
        Dim Cliente As ServicioSaint.ServiceClient = Nothing
        Try
            Cliente = New ServicioSaint.ServiceClient()
            Dim Respuesta As String = Cliente.GetLicenseBySerial(If(Licencia, ""), If(My.Settings.ApiKeySaint, ""))
            Cliente.Close()

            ' The answer is "StatusLic;FechaExp;Mensaje": StatusLic "1" valid, "0" refused;
            ' FechaExp the licence's expiry as yyyy-MM-dd, or empty; Mensaje the text for the user.
            Dim Partes() As String = Split(If(Respuesta, ""), ";", 3)
            ApiSaint.StatusLic = Partes(0).Trim
            If Partes.Length > 1 Then ApiSaint.FechaExp = Partes(1).Trim
            If Partes.Length > 2 Then ApiSaint.Mensaje = Partes(2).Trim
            ApiSaint.StatusConsulta = "0"
            If IsDate(ApiSaint.FechaExp) Then
                Api_ExpLIc = Format(CDate(ApiSaint.FechaExp), "yyyy-MM-dd")
            End If
            Return "Licencia Saint: " & Licencia & vbCrLf & ApiSaint.Mensaje
        Catch ex As Exception
            If Cliente IsNot Nothing Then Cliente.Abort()
            ApiSaint.StatusConsulta = "1"
            ' Mono reports a refused connection as "System error."; the cause is in the inner one.
            ApiSaint.Mensaje = ex.Message & If(ex.InnerException Is Nothing, "", " (" & ex.InnerException.Message & ")")
            Return "Error al consultar licencia Saint: " & ApiSaint.Mensaje
        End Try
    End Function

End Module
