Imports System.IO

''' <summary>Form5 con la licencia rechazada, y detrás de Activar la subida y el filtro.</summary>
Public Class VentanaPrincipalTests

    ''' <summary>
    ''' The filter keeps type A and B invoices that have at least one item with NroLineaC=0. The
    ''' expected counts and totals below use this same filter, so they can be compared with Form5's
    ''' grid.
    ''' </summary>
    Private Const Facturas As String = "FROM EMPRESA.SAFACT F WHERE F.TipoFac IN ('A','B') AND EXISTS
        (SELECT 1 FROM EMPRESA.SAITEMFAC I WHERE I.TipoFac=F.TipoFac AND I.NumeroD=F.NumeroD AND I.NroLineaC=0)"

    Private Function AbrirForm5() As Form5
        Apoyo.Empezar()
        InstalarDesdeForm2()
        Mensajes.Clear()
        Dim F5 As Form5 = Formas.Form5
        F5.Show()
        ' DoEvents processes the messages queued by Show before the callers inspect the form.
        Application.DoEvents()
        Return F5
    End Function

    ''' <summary>
    ''' Guarda los datos FTP con esa clave, recarga la grilla (NUMSERIE sale de FTPMConf) y pasa
    ''' detrás de la verificación de licencia con Activar.
    ''' </summary>
    Private Sub PrepararSubida(F5 As Form5, ClaveFTP As String)
        ConexFTP.InsertarConf_FTP("ftp://127.0.0.1:2121", "mall", ClaveFTP, "ventas")
        F5.FiltrarVistas()
        F5.Activar()
    End Sub

    Private Function Total(Grid As DataGridView) As Decimal
        ' CDec turns a Nothing cell into 0, but a DBNull cell throws InvalidCastException, so
        ' every row needs a value.
        Return Grid.Rows.Cast(Of DataGridViewRow).Sum(Function(r) CDec(r.Cells("TOTALNETO").Value))
    End Function

    <Fact>
    Public Sub Form5AbreVencidaConVentasPorDiaYPorHora()
        Dim F5 = AbrirForm5()
        Try
            ' The license check fails in this setup, so Form5 opens expired: the grid and upload
            ' button are disabled while the menu stays usable.
            Assert.Equal("Licencia Vencida", F5.Label1.Text)
            Assert.False(F5.GridVentas.Enabled)
            Assert.False(F5.Button1.Enabled)
            Assert.True(F5.MenuStrip1.Enabled)
            Assert.Contains(Mensajes, Function(m) m.Contains("Licencia FTPMALL Vencida"))

            Dim Dias = CInt(Consultar("SELECT COUNT(DISTINCT DATE(F.FechaE)) " & Facturas).Rows(0)(0))
            ' Type B invoices count negative. For example, an A invoice of 100 and a B invoice of
            ' 30 give a net of 70.
            Dim Neto = CDec(Consultar("SELECT SUM(CASE WHEN F.TipoFac='B' THEN -1 ELSE 1 END*(F.TGravable+F.Texento+F.MtoTax)) " & Facturas).Rows(0)(0))
            Assert.True(Dias > 1)
            Assert.Equal(Dias, F5.GridVentas.Rows.Count)
            ' Ids run from 1 to Dias in grid order; three days, for example, give 1, 2, 3.
            Assert.Equal(Enumerable.Range(1, Dias).ToList, F5.GridVentas.Rows.Cast(Of DataGridViewRow).Select(Function(r) CInt(r.Cells("Id").Value)).ToList)
            Assert.Equal(Neto, Total(F5.GridVentas))

            ' Por hora, una fila por día y hora.
            F5.ComboBox1.SelectedIndex = 1
            F5.FiltrarVistas()
            Dim Horas = CInt(Consultar("SELECT COUNT(DISTINCT DATE(F.FechaE), HOUR(F.FechaE)) " & Facturas).Rows(0)(0))
            Assert.True(Horas > Dias)
            Assert.Equal(Horas, F5.GridVentas.Rows.Count)
            Assert.Equal("HORA", F5.GridVentas.Columns(3).Name)
            Assert.Equal(Neto, Total(F5.GridVentas))
        Finally
            F5.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SubirInformacionGuardaEscribeYEnviaPorFTP()
        Dim F5 = AbrirForm5()
        Try
            PrepararSubida(F5, "mall")
            Mensajes.Clear()
            ' The rows are counted before the click because a successful upload empties the grid.
            Dim Filas = F5.GridVentas.Rows.Count
            Dim Antes = Directory.GetFiles("/tmp/ftpmall/ftp/ventas").Length
            F5.Button1.PerformClick()
            Assert.Empty(Mensajes)

            Dim Guardadas = Consultar("SELECT ID, ID_OPER FROM EMPRESA.FTPMVentas ORDER BY ID")
            Assert.Equal(Filas, Guardadas.Rows.Count)
            ' Every row saved by one click shares a single ID_OPER.
            Assert.Single(Guardadas.Rows.Cast(Of DataRow).Select(Function(r) r("ID_OPER").ToString).Distinct)
            ' The newest file by write time is taken as the upload, and the count check confirms
            ' that exactly one file was added.
            Dim Subido = Directory.GetFiles("/tmp/ftpmall/ftp/ventas").OrderBy(Function(a) File.GetLastWriteTime(a)).Last
            Assert.Equal(Antes + 1, Directory.GetFiles("/tmp/ftpmall/ftp/ventas").Length)
            Dim Lineas = File.ReadAllLines(Subido)
            Assert.Equal(Filas, Lineas.Length)
            ' Each line must hold 10 comma-separated fields, and the first line starts with Id 1.
            Assert.All(Lineas, Sub(l) Assert.Equal(10, l.Split(","c).Length))
            Assert.StartsWith("1,", Lineas(0))
            ' Lo enviado no vuelve a listarse.
            Assert.Equal(0, F5.GridVentas.Rows.Count)
        Finally
            F5.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SubidaConClaveFTPErradaAvisaYBorraLasFilas()
        Dim F5 = AbrirForm5()
        Try
            ' With a wrong FTP password the upload fails and the rows already inserted into
            ' FTPMVentas are removed. Btn2 and FiltrarVistas then bring back the same number of
            ' rows.
            PrepararSubida(F5, "errada")
            Dim Filas = F5.GridVentas.Rows.Count
            F5.Button1.PerformClick()
            Assert.Contains(Mensajes, Function(m) m.Contains("Error al subir Registros a la nube"))
            Assert.Equal(0, Consultar("SELECT * FROM EMPRESA.FTPMVentas").Rows.Count)
            F5.Btn2.PerformClick()
            F5.FiltrarVistas()
            Assert.Equal(Filas, F5.GridVentas.Rows.Count)
        Finally
            F5.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UnaFilaQueFallaAlEscribirElTxtNoSeSubeYBorraLasFilas()
        Dim F5 = AbrirForm5()
        Try
            PrepararSubida(F5, "mall")
            Dim Antes = Directory.GetFiles("/tmp/ftpmall/ftp/ventas").Length
            ' Guardadas las filas en FTPMVentas, la última queda sin Id antes de escribir el archivo.
            AddHandler F5.Label8.TextChanged, Sub()
                                                  If F5.Label8.Text.EndsWith("guardados en base de datos") Then
                                                      F5.GridVentas.Rows(F5.GridVentas.Rows.Count - 1).Cells("Id").Value = Nothing
                                                  End If
                                              End Sub
            F5.Button1.PerformClick()
            Assert.Contains(Mensajes, Function(m) m.StartsWith("Error al crear txt"))
            Assert.Equal(Antes, Directory.GetFiles("/tmp/ftpmall/ftp/ventas").Length)
            Assert.Equal(0, Consultar("SELECT * FROM EMPRESA.FTPMVentas").Rows.Count)
        Finally
            F5.Close()
        End Try
    End Sub

    <Fact>
    Public Sub UnaOperacionYaGuardadaNoSeGuardaDosVeces()
        Dim F5 = AbrirForm5()
        Try
            PrepararSubida(F5, "mall")
            ' InsertarRegistrosFTP is called directly, twice, with the same operation code. The
            ' first call returns an empty string and saves one row per grid row. The second must
            ' return an error and add nothing.
            Dim Guardar = Function() Ventas.InsertarRegistrosFTP("2612160101", F5.GridVentas, F5.ProgressBar1, F5.Label7, F5.Label6, F5.Label8, F5.Btn1, F5.Btn2)
            Assert.Equal("", Guardar())
            Dim Filas = Consultar("SELECT * FROM EMPRESA.FTPMVentas").Rows.Count
            Assert.Equal(F5.GridVentas.Rows.Count, Filas)
            Assert.StartsWith("Error al enviar registros", Guardar())
            Assert.Equal(Filas, Consultar("SELECT * FROM EMPRESA.FTPMVentas").Rows.Count)
        Finally
            F5.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Form6FiltraLosCorrelativosQueListaForm5()
        Dim F5 = AbrirForm5()
        Try
            F5.Activar()
            Mensajes.Clear()
            ' The filter holds two fragments separated by ";". The expected day count matches
            ' NumeroD against each fragment, and NotEqual makes sure the filter really narrows the
            ' list.
            Dim Filtro As String = "F2;D1"
            Dim Esperadas = CInt(Consultar("SELECT COUNT(DISTINCT DATE(F.FechaE)) " & Facturas &
                                           " AND (F.NumeroD LIKE '%F2%' OR F.NumeroD LIKE '%D1%')").Rows(0)(0))
            Assert.NotEqual(F5.GridVentas.Rows.Count, Esperadas)
            Dim F6 As Form6 = Formas.Form6
            Apoyo.Dialogo(F6, Sub()
                                  F6.TextBox1.Text = "L-07"
                                  F6.TextBox2.Text = Filtro
                                  F6.Button1.PerformClick()
                              End Sub)
            Assert.Empty(Mensajes)
            F5.FiltrarVistas()
            Assert.Equal(Esperadas, F5.GridVentas.Rows.Count)
            ' Every row listed afterwards carries the series L-07 entered in Form6.
            Assert.All(F5.GridVentas.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Equal("L-07", r.Cells("NUMSERIE").Value))
        Finally
            F5.Close()
        End Try
    End Sub

End Class
