''' <summary>El arranque por Form1 y la actualización de versión.</summary>
Public Class InicioTests

    <Fact>
    Public Sub SinConexionGuardadaAbreForm2YTerminaAlCerrarlo()
        Apoyo.Empezar()
        Dim VioForm2 As Boolean = False
        ' With no saved connection, Form1 must open Form2. Closing Form2 at once must end the
        ' message loop, so Application.Run returns and Form1 is disposed.
        AlAbrir = Sub(f)
                      If TypeOf f Is Form2 Then
                          VioForm2 = True
                          f.Close()
                      End If
                  End Sub
        Dim Inicio As Form1 = Formas.Form1
        Application.Run(Inicio)
        Assert.True(VioForm2)
        Assert.True(Inicio.IsDisposed)
        Assert.Equal("1.0.0", Conex.IdVersion)
        Assert.Empty(Mensajes)
    End Sub

    <Fact>
    Public Sub ConexionGuardadaDeVersionAnteriorActualizaYAbreForm5()
        Apoyo.Empezar()
        InstalarDesdeForm2()
        ' Setting the stored version to 99 and clearing ConxSQL makes Form1 load the saved
        ' connection and run the upgrade. The asserts expect IdVersion to become 100 and Form5 to
        ' open without Form2.
        Apoyo.EjecutarMaria("UPDATE EMPRESA.DMXPARAM SET IdVersion=99 WHERE App='FTPMALL'")
        Conex.ConxSQL = ""
        Mensajes.Clear()
        Dim Vistos As New List(Of String)
        AlAbrir = Sub(f)
                      Vistos.Add(f.Name)
                      If TypeOf f Is Form5 Then f.Close()
                  End Sub
        Application.Run(Formas.Form1)
        Assert.Contains("Form5", Vistos)
        Assert.DoesNotContain("Form2", Vistos)
        Assert.Equal(100, CInt(Consultar("SELECT IdVersion FROM EMPRESA.DMXPARAM WHERE App='FTPMALL'").Rows(0)(0)))
        Assert.Equal(100, Conex.ActVersion + 1)
        Assert.Equal(CadenaSQL(), Conex.ConxSQL)
    End Sub

End Class
