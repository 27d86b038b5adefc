''' <summary>
''' Código de local y filtro de correlativos de las ventas; al guardar se rehacen las vistas.
''' </summary>
Public Class Form6

    Private Sub Form6_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Conf As DataTable = ConexFTP.MostrarFTPMConf()
        If Conf IsNot Nothing AndAlso Conf.Rows.Count > 0 Then
            TextBox1.Text = Conf.Rows(0).Item("CodLocal").ToString
            TextBox2.Text = Conf.Rows(0).Item("CorrelVentas").ToString
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Error_F As String = Ventas.InsertarConf_Ventas(TextBox1.Text, TextBox2.Text)
        If Error_F <> "" Then
            MessageBox.Show(Error_F, "Error al guardar configuración", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' Las vistas llevan el filtro escrito, así que se borran y se crean de nuevo como en
        ' Instalacion.Programar.
        VistaVentas.BorrarVista_Ventas_Horas()
        VistaVentas.BorrarVista_Ventas_Dias()
        VistaVentas.BorrarVista_Total_Artic()
        VistaVentas.CrearVista_Total_Artic()
        VistaVentas.CrearVista_Ventas_Horas()
        VistaVentas.CrearVista_Ventas_Dias()
        Me.Close()
    End Sub

End Class
