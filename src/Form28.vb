''' <summary>
''' Autorización antes de las configuraciones: deja Usuarios.CodNivl y Usuarios.Autorizado.
''' </summary>
Public Class Form28

    Private Sub Form28_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' These are cleared on each load, so an authorization from an earlier opening of the form
        ' does not carry over.
        Usuarios.CodNivl = ""
        Usuarios.Autorizado = "0"
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Usuarios.Autorizar(TextBox1.Text, TextBox2.Text)
        If Usuarios.Autorizado = "1" Then
            Me.Close()
        Else
            MsgBox("Usuario o contraseña incorrectos", vbExclamation)
        End If
    End Sub

End Class
