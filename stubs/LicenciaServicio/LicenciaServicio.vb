' Stand-in for the licence web service the program asks through ServicioSaint.IService. It listens
' on http://127.0.0.1:8733/ (another port as first argument) and answers the SOAP 1.1 call
' GetLicenseBySerial (action http://tempuri.org/IService/GetLicenseBySerial). It always refuses:
' the result is "0;;<message naming the serial>" (StatusLic;FechaExp;Mensaje), whatever serial
' or key it gets. Other requests get a SOAP fault.
Module LicenciaServicio

    ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    ReadOnly Tempuri As XNamespace = "http://tempuri.org/"
    Const Accion As String = "http://tempuri.org/IService/GetLicenseBySerial"

    Sub Main(args As String())
        Dim Puerto As String = If(args.Length > 0, args(0), "8733")
        Dim Oyente As New HttpListener
        Oyente.Prefixes.Add("http://127.0.0.1:" & Puerto & "/")
        Oyente.Start()
        Console.WriteLine("Servicio de licencias escuchando en http://127.0.0.1:" & Puerto & "/")
        Do
            Dim Ctx As HttpListenerContext = Oyente.GetContext()
            Try
                Atender(Ctx)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
            Finally
                Ctx.Response.Close()
            End Try
        Loop
    End Sub

    Sub Atender(Ctx As HttpListenerContext)
        Dim Cuerpo As XElement
        Dim Estado As Integer = 200
        Dim SoapAction As String = If(Ctx.Request.Headers("SOAPAction"), "").Trim(""""c)
        Dim Llamada As XElement = Nothing
        If Ctx.Request.HttpMethod = "POST" AndAlso SoapAction = Accion Then
            Using Lector As New StreamReader(Ctx.Request.InputStream, Ctx.Request.ContentEncoding)
                Llamada = XDocument.Parse(Lector.ReadToEnd()).Root.Element(Soap + "Body")?.Element(Tempuri + "GetLicenseBySerial")
            End Using
        End If
        If Llamada IsNot Nothing Then
            Dim Serial As String = If(CStr(Llamada.Element(Tempuri + "serial")), "")
            Console.WriteLine("GetLicenseBySerial " & Serial & ": rechazada")
            Cuerpo = New XElement(Tempuri + "GetLicenseBySerialResponse",
                         New XElement(Tempuri + "GetLicenseBySerialResult",
                             "0;;Licencia " & Serial & " no autorizada por el servicio de licencias"))
        Else
            Estado = 500
            Cuerpo = New XElement(Soap + "Fault",
                         New XElement("faultcode", "s:Client"),
                         New XElement("faultstring", "Operación no soportada: " & Ctx.Request.HttpMethod & " " & SoapAction))
        End If
        Dim Sobre As New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "s", Soap), New XElement(Soap + "Body", Cuerpo))
        Dim Bytes() As Byte = Text.Encoding.UTF8.GetBytes(Sobre.ToString(SaveOptions.DisableFormatting))
        Ctx.Response.StatusCode = Estado
        Ctx.Response.ContentType = "text/xml; charset=utf-8"
        Ctx.Response.ContentLength64 = Bytes.Length
        Ctx.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
    End Sub

End Module
