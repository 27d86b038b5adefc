''' <summary>Form4 muestra que no hay licencia y la validación termina rechazada.</summary>
Public Class LicenciaTests

    <Fact>
    Public Sub Form4SinRegistroYValidacionRechazada()
        Apoyo.Empezar()
        InstalarDesdeForm2()
        Mensajes.Clear()
        Dim F4 As Form4 = Formas.Form4
        Dim Antes As String = Nothing, Despues As String = Nothing
        ' Button1 runs the validation. The text is read before and after the click, and both times
        ' it must start with "No hay licencia registrada" because the cloud refuses the record.
        Apoyo.Dialogo(F4, Sub()
                              Antes = F4.TextBox1.Text
                              F4.Button1.PerformClick()
                              Despues = F4.TextBox1.Text
                          End Sub)
        Assert.StartsWith("No hay licencia registrada", Antes)
        Assert.Equal(Antes, Despues)
        ' Both the cloud insert error and the local missing-license message are expected, and
        ' FTPMCNX must stay empty.
        Assert.Contains(Mensajes, Function(m) m.StartsWith("Error al Insertar Registro CNX"))
        Assert.Contains(Mensajes, Function(m) m.Contains("Licencia no registrada en base de datos local"))
        Assert.Equal(0, Consultar("SELECT * FROM FTPMALL.FTPMCNX").Rows.Count)
    End Sub

End Class
