''' <summary>
''' Lista las conexiones guardadas de FTPMALL; permite activar una o eliminar las seleccionadas.
''' </summary>
Public Class Form3

    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargarConexiones()
    End Sub

    Sub CargarConexiones()
        Conexiones.DataSource = Conex.MostrarConexionesAPP()
        ' The stored password column stays bound but is hidden from the grid.
        If Conexiones.Columns.Contains("Pass") Then Conexiones.Columns("Pass").Visible = False
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Conexiones.CurrentRow Is Nothing Then Exit Sub
        Conex.CambiarStatusConexActual(Conexiones.CurrentRow.Cells("CadConex").Value.ToString)
        ' CadConexDLL is called again so that CNX_Report1 and CNX_Report2, which it assigns from
        ' the active connection, follow the change.
        Conex.CadConexDLL()
        CargarConexiones()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Conex.BorrarConexion()
        CargarConexiones()
    End Sub

End Class
