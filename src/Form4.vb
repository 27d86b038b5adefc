''' <summary>
''' Muestra el registro local de la licencia y la valida contra la nube.
''' </summary>
Public Class Form4

    Private Sub Form4_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MostrarRegistro()
    End Sub

    Sub MostrarRegistro()
        Dim Registro As String = Licencia.ConsultarCNX(My.Settings.LicenSaintClient)
        If Registro = "" Then Registro = "No hay licencia registrada en la base de datos local"
        TextBox1.Text = Registro
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Licencia.ValidarLicencia()
        MostrarRegistro()
    End Sub

End Class
