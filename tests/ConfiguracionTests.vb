''' <summary>La autorización de Form28 y los datos FTP de Form7, como los abre Form5.</summary>
Public Class ConfiguracionTests

    ''' <summary>
    ''' Form5's FTP connection menu handler is not public, so it is looked up by reflection and
    ''' invoked with the form itself as sender. The name must match exactly, accent included, or
    ''' GetMethod returns Nothing and the Invoke call throws NullReferenceException.
    ''' </summary>
    Private Sub ConexionFTPDesdeMenu(F5 As Form5)
        GetType(Form5).GetMethod("ConexiónFTPToolStripMenuItem_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(F5, {F5, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub Form28AutorizaSoloConLaClaveDeSOLDANEX()
        Apoyo.Empezar()
        InstalarDesdeForm2()
        ' Installation messages are cleared so the single-message check below counts only the
        ' rejected login.
        Mensajes.Clear()
        Dim F28 As Form28 = Formas.Form28
        ' The first attempt uses the right user name with a wrong key, so Autorizado must stay "0"
        ' and exactly one message must appear.
        Apoyo.Dialogo(F28, Sub()
                               F28.TextBox1.Text = "SOLDANEX"
                               F28.TextBox2.Text = "otra"
                               F28.Button1.PerformClick()
                           End Sub)
        Assert.Equal("0", Usuarios.Autorizado)
        Assert.Single(Mensajes)

        F28 = Formas.Form28
        ' With the key read from the application settings, the same user is authorized and gets
        ' level "1".
        Apoyo.Dialogo(F28, Sub()
                               F28.TextBox1.Text = "SOLDANEX"
                               F28.TextBox2.Text = FTPMall.My.MySettings.Default.ClaveSOLDANEX
                               F28.Button1.PerformClick()
                           End Sub)
        Assert.Equal("1", Usuarios.Autorizado)
        Assert.Equal("1", Usuarios.CodNivl)
    End Sub

    <Fact>
    Public Sub Form7GuardaSoloUnaCarpetaQueExiste()
        Apoyo.Empezar()
        InstalarDesdeForm2()
        Mensajes.Clear()
        Dim F5 As Form5 = Formas.Form5
        F5.Show()
        Try
            F5.Activar()
            Mensajes.Clear()
            Dim Carpeta As String = "noexiste"
            ' AlAbrir runs for each form opened during the menu action. Form28 is answered with
            ' the valid key so the menu goes on to Form7. The Tag marker keeps a Form7 instance
            ' from being filled and submitted twice.
            AlAbrir = Sub(f)
                          If TypeOf f Is Form28 Then
                              Dim F28 = DirectCast(f, Form28)
                              F28.TextBox1.Text = "SOLDANEX"
                              F28.TextBox2.Text = FTPMall.My.MySettings.Default.ClaveSOLDANEX
                              F28.Button1.PerformClick()
                          ElseIf TypeOf f Is Form7 AndAlso f.Tag Is Nothing Then
                              f.Tag = "hecho"
                              Dim F7 = DirectCast(f, Form7)
                              F7.TextBox1.Text = "ftp://127.0.0.1:2121"
                              F7.TextBox2.Text = "mall"
                              F7.TextBox3.Text = "mall"
                              F7.TextBox4.Text = Carpeta
                              F7.Button1.PerformClick()
                              ' Form7 is closed here only if it is still visible, so the menu call
                              ' can return.
                              If f.Visible Then f.Close()
                          End If
                      End Sub
            ConexionFTPDesdeMenu(F5)
            ' A missing folder must raise the connection error and leave no FTPMConf row with a
            ' server.
            Assert.Contains(Mensajes, Function(m) m.StartsWith("Error de conexión: Carpeta no existente"))
            Assert.Equal(0, Consultar("SELECT * FROM EMPRESA.FTPMConf WHERE FtpServ<>''").Rows.Count)

            ' The lambda captures Carpeta, so this new value is what the handler writes on the
            ' second menu call.
            Carpeta = "ventas"
            Mensajes.Clear()
            ConexionFTPDesdeMenu(F5)
            Assert.Empty(Mensajes)
            Dim Conf = ConexFTP.MostrarFTPMConf().Rows(0)
            Assert.Equal("ventas", Conf("FtpCarp"))
            ' The stored password differs from the plain text but decrypts back to it, so FtpPass
            ' is saved encrypted.
            Assert.NotEqual("mall", Conf("FtpPass"))
            Assert.Equal("mall", Encriptacion.Desencriptar(Conf("FtpPass").ToString))
        Finally
            F5.Close()
        End Try
    End Sub

End Class
