''' <summary>
''' Builds a plain-text report of this installation and mails it through SMTP, with the addresses
''' and server taken from the settings. The report holds the company name and licence from SACONF,
''' the app's serial, station, local IPv4, version and the current time. Any error along the way
''' ends in one message box and the sub returns normally, so callers cannot tell whether the mail
''' went out.
''' </summary>
Module Email_Installer

    ''' <summary>
    ''' Sends the installation's data to the address of the settings (CorreoEmail is both sender and
    ''' recipient) through the SMTP server CorreoHost:CorreoPuerto, without SSL. Credentials are
    ''' given only when CorreoPassword is set.
    ''' </summary>
    Public Sub Enviar_Correo_Installer()
        Try
            Dim Datos As New DatosEmail With {
                .Host = My.Settings.CorreoHost,
                .Puerto = My.Settings.CorreoPuerto,
                .Email = My.Settings.CorreoEmail,
                .Password = My.Settings.CorreoPassword,
                .Titulo = My.Settings.CorreoTitulo
            }
            Dim Cuerpo As String = "Empresa: " & Conex.VerCampoSaconf("Descrip") & vbCrLf &
                                   "Licencia Saint: " & Conex.VerCampoSaconf("NroSerial") & vbCrLf &
                                   "Serial APP: " & My.Settings.Serial & vbCrLf &
                                   "Estación: " & Conex.Estacion & vbCrLf &
                                   "IP: " & MiIp() & vbCrLf &
                                   "Versión: " & Conex.IdVersion & vbCrLf &
                                   "Fecha: " & Format(Now, "yyyy-MM-dd HH:mm:ss")

            Using Correo As New Net.Mail.MailMessage(Datos.Email, Datos.Email, Datos.Titulo, Cuerpo)
                ' CInt throws when CorreoPuerto is not numeric, and the Catch below reports it.
                Using Smtp As New Net.Mail.SmtpClient(Datos.Host, CInt(Datos.Puerto))
                    Smtp.EnableSsl = False
                    ' With no password, no credentials are set, so the message is sent without
                    ' authentication.
                    If Not String.IsNullOrEmpty(Datos.Password) Then
                        Smtp.Credentials = New Net.NetworkCredential(Datos.Email, Datos.Password)
                    End If
                    Smtp.Send(Correo)
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al enviar correo de instalación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Module
