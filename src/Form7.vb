''' <summary>
''' Datos del servidor FTP del centro comercial; solo se guardan si la carpeta existe en él.
''' </summary>
Public Class Form7

    Private Sub Form7_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Conf As DataTable = ConexFTP.MostrarFTPMConf()
        If Conf IsNot Nothing AndAlso Conf.Rows.Count > 0 Then
            TextBox1.Text = Conf.Rows(0).Item("FtpServ").ToString
            TextBox2.Text = Conf.Rows(0).Item("FtpUser").ToString
            ' The password is kept encrypted in the configuration and is shown decrypted here.
            TextBox3.Text = Encriptacion.Desencriptar(Conf.Rows(0).Item("FtpPass").ToString)
            TextBox4.Text = Conf.Rows(0).Item("FtpCarp").ToString
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Nothing is stored unless ConectarFTP succeeds with the typed values; on failure the form
        ' stays open with them.
        If ConexFTP.ConectarFTP(TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text) Then
            ConexFTP.InsertarConf_FTP(TextBox1.Text, TextBox2.Text, TextBox3.Text, TextBox4.Text)
            Me.Close()
        End If
    End Sub

End Class
