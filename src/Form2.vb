''' <summary>
''' Conexión a la base de datos de la empresa: con la conexión abierta corre la instalación y deja
''' la conexión como activa.
''' </summary>
Public Class Form2

    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With no active connection yet, the fields stay blank for a first setup.
        If ConxSQL = "" Then Exit Sub
        Dim Activa As DataTable = Conex.MostrarConeXActiva(ConxSQL)
        If Activa IsNot Nothing AndAlso Activa.Rows.Count > 0 Then
            With Activa.Rows(0)
                TextBox1.Text = .Item("DesIstan").ToString
                TextBox2.Text = .Item("DesBD").ToString
                TextBox3.Text = .Item("Usuario").ToString
                TextBox4.Text = .Item("Pass").ToString
                TextBox5.Text = .Item("Descrip").ToString
                ComboBox1.Text = .Item("Pais").ToString
            End With
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ConxSQL = "Data Source=" & TextBox1.Text & "; initial catalog = " & TextBox2.Text & "; user id =" & TextBox3.Text & "; password =" & TextBox4.Text
        If Conex.Conexion() Then
            ' Only the test needs this connection, so it is closed before the installation runs.
            cnn.Close()
            Instalacion.CrearDirectorios()
            Instalacion.Programar(ProgressBar1, Label1, Panel1)
            ' The form closes only once CadConexDLL finds an active connection after Programar;
            ' otherwise it stays open for another try.
            If Conex.CadConexDLL() <> "" Then Me.Close()
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Form3.ShowDialog()
        Form3.Close()
    End Sub

End Class
