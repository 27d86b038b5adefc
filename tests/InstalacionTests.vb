Imports System.IO

''' <summary>La instalación desde Form2 y las conexiones guardadas de Form3.</summary>
Public Class InstalacionTests

    <Fact>
    Public Sub Form2InstalaBaseTablasConexionNubeYCorreo()
        Apoyo.Empezar()
        ' A random eight-character suffix gives a name unlikely to appear in the connections file
        ' by chance, which keeps the plain-text check below meaningful.
        Dim Nombre As String = "Tienda " & Guid.NewGuid.ToString("N").Substring(0, 8)
        InstalarDesdeForm2(Nombre)

        ' La única alerta es la del registro de licencia, que la nube rechaza.
        Assert.All(Mensajes, Sub(m) Assert.StartsWith("Error al Insertar Registro CNX", m))
        ' Assert.All passes on an empty list, so NotEmpty is what proves the license error really
        ' occurred.
        Assert.NotEmpty(Mensajes)
        Assert.Equal(CadenaSQL(), Conex.ConxSQL)
        Assert.Equal(Nombre, FTPMall.My.MySettings.Default.EmpAct)

        ' Installation must write one FTPMInstal row for this station with Estatus 1 and create
        ' SOLDANEX at level "1". FTPMCNX stays empty because the cloud refused the license record.
        Dim Instal = Consultar("SELECT * FROM FTPMALL.FTPMInstal")
        Assert.Equal(1, Instal.Rows.Count)
        Assert.Equal(Conex.Estacion, Instal.Rows(0)("Estacion"))
        Assert.Equal(1, CInt(Instal.Rows(0)("Estatus")))
        Assert.Equal("1", Consultar("SELECT Nivel FROM FTPMALL.FTPMUsuarios WHERE Usuario='SOLDANEX'").Rows(0)(0))
        Assert.Equal(0, Consultar("SELECT * FROM FTPMALL.FTPMCNX").Rows.Count)
        ' SHOW TABLES ... LIKE returns one row per match, so each table and view must exist in
        ' EMPRESA.
        For Each Tabla In {"DMXPARAM", "FTPMConf", "FTPMVentas", "VW_ADM_VentasXDias_SOLDANEX_FTP"}
            Assert.Equal(1, Consultar("SHOW TABLES FROM EMPRESA LIKE '" & Tabla & "'").Rows.Count)
        Next

        ' El archivo de conexiones guarda la fila activa, cifrada.
        Dim Guardadas = Conex.MostrarConexionesAPP()
        Assert.Equal(1, Guardadas.Rows.Count)
        Assert.Equal("1", Guardadas.Rows(0)("Status"))
        ' The company name is not found in the raw file text, which shows the saved row is not
        ' stored as plain text.
        Assert.DoesNotContain(Nombre, File.ReadAllText(Conex.Dir_ConexApp))

        ' The license written to settings must be nonempty and match exactly one client row in the
        ' cloud database.
        Dim Licen = FTPMall.My.MySettings.Default.LicenSaintClient
        Assert.NotEqual("", Licen)
        Assert.Equal(1, Consultar("SELECT * FROM nube.DMXCLIENTENUBE WHERE LicenSaint='" & Licen & "'").Rows.Count)
        ' Una sola fila de la estación, con la licencia de SACONF desde la primera instalación.
        Dim Registro = Consultar("SELECT Estacion, LicenSaint FROM nube.DMXREGCONEXNUBE")
        Assert.Equal(1, Registro.Rows.Count)
        Assert.Equal(Conex.Estacion, Registro.Rows(0)("Estacion"))
        ' The registered license is the serial number from SACONF, compared as stored.
        Assert.Equal(Consultar("SELECT NroSerial FROM EMPRESA.SACONF").Rows(0)(0), Registro.Rows(0)("LicenSaint"))
        ' El último correo recibido lleva la licencia y la estación; su cuerpo viene en base64.
        Dim Correo = File.ReadAllText("/tmp/ftpmall/correo.log").Split({"X-Peer:"}, StringSplitOptions.None).Last
        ' The body starts at the first blank line, two line feeds after the headers, and ends at
        ' the log's end marker. What lies between is the base64 text decoded below.
        Dim Cuerpo = Correo.Substring(Correo.IndexOf(vbLf & vbLf)).Split({"------------ END"}, StringSplitOptions.None)(0)
        Dim Texto = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Cuerpo.Trim))
        Assert.Contains("Licencia Saint: " & Licen, Texto)
        Assert.Contains(Conex.Estacion, Texto)
    End Sub

    <Fact>
    Public Sub Form2ConServidorEquivocadoAvisaSinConexion()
        Apoyo.Empezar()
        Dim F2 As Form2 = Formas.Form2
        Apoyo.Dialogo(F2, Sub()
                              ' Port 1 on the local host is given as the server, so the connection
                              ' is expected to fail. Only the connection alert may appear, and no
                              ' ftpmall database may be created.
                              F2.TextBox1.Text = "127.0.0.1,1"
                              F2.TextBox2.Text = Empresa
                              F2.Button1.PerformClick()
                          End Sub)
        Assert.Equal({"Alerta de conexión: Sin conexión a base de datos"}, Mensajes)
        Assert.Equal(0, Consultar("SHOW DATABASES LIKE 'ftpmall'").Rows.Count)
    End Sub

    <Fact>
    Public Sub Form2MuestraLaConexionActivaYRenombraLaEmpresa()
        Apoyo.Empezar()
        InstalarDesdeForm2("Tienda Centro")
        Mensajes.Clear()
        Dim F2 As Form2 = Formas.Form2
        Dim Mostrado As String = Nothing
        Apoyo.Dialogo(F2, Sub()
                              ' The fields are read before anything changes, so Mostrado holds
                              ' what Form2 loaded from the active connection: server, database and
                              ' description.
                              Mostrado = F2.TextBox1.Text & "|" & F2.TextBox2.Text & "|" & F2.TextBox5.Text
                              Assert.False(F2.TextBox5.Modified)
                              F2.TextBox5.Text = "Tienda Este"
                              ' Assigning Text from code leaves Modified false, so it is set by
                              ' hand to make Form2 treat the description as edited.
                              F2.TextBox5.Modified = True
                              F2.Button1.PerformClick()
                          End Sub)
        Assert.Equal(Servidor & "|" & Empresa & "|Tienda Centro", Mostrado)
        Dim Guardadas = Conex.MostrarConexionesAPP()
        Assert.Equal(1, Guardadas.Rows.Count)
        Assert.Equal("Tienda Este", Guardadas.Rows(0)("Descrip"))
        Assert.Equal("Tienda Este", FTPMall.My.MySettings.Default.EmpAct)
    End Sub

    <Fact>
    Public Sub Form3ListaActivaYEliminaConexiones()
        Apoyo.Empezar()
        InstalarDesdeForm2("Tienda Centro")
        ' La misma base por otro puerto explícito, con un usuario cuya clave lleva apóstrofo, es
        ' otra conexión guardada.
        EjecutarMaria("CREATE USER IF NOT EXISTS 'tienda'@'127.0.0.1' IDENTIFIED BY 'Cla''ve1'")
        EjecutarMaria("GRANT ALL PRIVILEGES ON *.* TO 'tienda'@'127.0.0.1'")
        ' Servidor is switched to the explicit port only for the second install. It is restored in
        ' Finally even if the install throws, so the later checks use the default server.
        Servidor = "127.0.0.1,1433"
        Try
            InstalarDesdeForm2("Tienda Norte", "tienda", "Cla've1")
        Finally
            Servidor = "127.0.0.1"
        End Try
        Assert.Contains("1433", Conex.ConxSQL)
        Mensajes.Clear()
        Dim F2 As Form2 = Formas.Form2
        Dim Usuario As String = Nothing
        ' Form2 is opened only to read TextBox3, which shows that the active connection is now the
        ' second one, with user tienda.
        Apoyo.Dialogo(F2, Sub() Usuario = F2.TextBox3.Text)
        Assert.Equal("tienda", Usuario)

        Dim F3 As Form3 = Formas.Form3
        Apoyo.Dialogo(F3, Sub()
                              ' Button1 activates the row of the current cell. Row 0 restores the
                              ' first connection string and company, and row 1 switches to the
                              ' connection with the quoted key. Row 0 is chosen again so the first
                              ' connection is active before deleting.
                              Assert.Equal(2, F3.Conexiones.Rows.Count)
                              F3.Conexiones.CurrentCell = F3.Conexiones.Rows(0).Cells("Descrip")
                              F3.Button1.PerformClick()
                              Assert.Equal(CadenaSQL(), Conex.ConxSQL)
                              Assert.Equal("Tienda Centro", FTPMall.My.MySettings.Default.EmpAct)
                              F3.Conexiones.CurrentCell = F3.Conexiones.Rows(1).Cells("Descrip")
                              F3.Button1.PerformClick()
                              Assert.Contains("Cla've1", Conex.ConxSQL)
                              F3.Conexiones.CurrentCell = F3.Conexiones.Rows(0).Cells("Descrip")
                              F3.Button1.PerformClick()

                              ' Button2 works on the selected rows, so the selection is cleared
                              ' first to make sure only row 1, the second connection, is removed.
                              F3.Conexiones.ClearSelection()
                              F3.Conexiones.Rows(1).Selected = True
                              F3.Button2.PerformClick()
                              Assert.Equal(1, F3.Conexiones.Rows.Count)
                          End Sub)
        Dim Quedan = Conex.MostrarConexionesAPP()
        Assert.Equal(1, Quedan.Rows.Count)
        Assert.Equal("Tienda Centro", Quedan.Rows(0)("Descrip"))
        ' The remaining row keeps the active status "1".
        Assert.Equal("1", Quedan.Rows(0)("Status"))

        ' La última también se elimina.
        F3 = Formas.Form3
        ' Deleting the only remaining row must leave no saved connections and raise no message.
        Apoyo.Dialogo(F3, Sub()
                              F3.Conexiones.Rows(0).Selected = True
                              F3.Button2.PerformClick()
                          End Sub)
        Assert.Equal(0, Conex.MostrarConexionesAPP().Rows.Count)
        Assert.Empty(Mensajes)
    End Sub

    <Fact>
    Public Sub LasConsultasDevuelvenLaConexionCompartida()
        Apoyo.Empezar()
        InstalarDesdeForm2()
        Mensajes.Clear()
        ' Con una sola conexión en el pool, una consulta que no la cierra deja a la siguiente sin
        ' conexión.
        Conex.ConxSQL = CadenaSQL() & "; Max Pool Size=1; Connect Timeout=2"
        Conex.MostrarSaconf()
        Conex.MostrarRegionesSaconf()
        Conex.MostrarParamInstal()
        Conex.MostrarInstal(Conex.Estacion)
        Conex.MostrarImagenEmpresa()
        Ventas.MostrarVentas("VW_ADM_VentasXDias_SOLDANEX_FTP", "20210101")
        ConexFTP.MostrarFTPMConf()
        Ventas.VerMaxID()
        Assert.Empty(Mensajes)
    End Sub

End Class
