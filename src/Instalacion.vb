''' <summary>
''' Runs the installer sequence: it builds the SQL Server database objects, records the installation
''' and removes folders of older versions, while a progress bar and label show each stage. Programar
''' calls the routines of other modules in a fixed order: database, tables, views dropped and
''' recreated, registration records, cloud registration and then directory work. Several steps run
''' only when FormActivo(Form2) returns "Activo". Any exception that reaches Programar stops the
''' sequence at that step and is shown in a message box. Routines that catch their own errors let
''' the sequence continue.
''' </summary>
Module Instalacion
    Public Sub Programar(ByRef ProgressBar As ProgressBar, Label As Label, Panel As Panel)
        Try
            ProgressBar.Maximum = 100
            ProgressBar.Minimum = 0

            Label.Visible = True
            Panel.Visible = True
            ProgressBar.Visible = True

            ProgressBar.Value = 10
            Label.Refresh()
            ' The percentage is Value * 100 / Maximum rounded by CLng. With Maximum at 100 it
            ' equals Value, so 10 gives "10 %".
            Dim ValorAct As String = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"

            Label.Text = "Creando base de datos " & ValorAct
            'Crear base de datos
            Conex.CrearBaseDatos()

            'Crear tabla parametros si es que no está creada
            Conex.CrearTablaParametros()
            ' CrearTablaFTP reports its own errors and returns normally, so a failure there does
            ' not stop the installation.
            ConexFTP.CrearTablaFTP()


            Ventas.CrearTablaVentas()

            'Crear tabla de registro
            Conex.CrearTablaInstalaciones()
            Licencia.CrearTablaReg()



            ProgressBar.Value = 20
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Actualizando " & ValorAct


            'Crear Vistas
            'Borrando vistas existentes
            ProgressBar.Value = 30
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Borrando Vistas " & ValorAct
            ' The views are dropped here before the Crear calls below recreate them, so these two
            ' groups must stay in this order.
            VistaVentas.BorrarVista_Ventas_Horas()

            VistaVentas.BorrarVista_Ventas_Dias()

            VistaVentas.BorrarVista_Total_Artic()

            ' The stages at 35, 45 and 55 percent only change the label, with no work between them
            ' and the next stage.
            ProgressBar.Value = 35
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Borrando Trigger/Funciones " & ValorAct
            ProgressBar.Value = 40
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Creando Vistas " & ValorAct
            'Creando vistas
            VistaVentas.CrearVista_Total_Artic()

            VistaVentas.CrearVista_Ventas_Horas()

            VistaVentas.CrearVista_Ventas_Dias()


            ProgressBar.Value = 45
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Creando FN/TR/SP " & ValorAct

            ProgressBar.Value = 50
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Insertando Registros " & ValorAct

            ' The two branches are exclusive: InsertarRegConex runs when Form2 is active, and
            ' CambiarVersion runs otherwise.
            If FormActivo(Form2) = "Activo" Then
                Conex.InsertarRegConex()
            Else
                Conex.CambiarVersion()
            End If


            ' InsertarRegInstal runs on every path here, and it runs a second time below when the
            ' stored status is 0.
            Conex.InsertarRegInstal()
            Usuarios.InsertarRegUserSOLDANEX()

            ProgressBar.Value = 55
            Label.Refresh()

            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"

            Label.Text = "Creando Reportes " & ValorAct


            ProgressBar.Value = 60
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Conectando a la nube " & ValorAct

            If FormActivo(Form2) = "Activo" Then
                ApiSaintWeb.ConsultarApiSaint(My.Settings.LicenSaintClient)
                ConexNube.InsertarClienteNube()
                ConexNube.InsertarRegConexNube()
            End If

            ' Licencia.InsertarReg runs whether or not Form2 is active.
            Licencia.InsertarReg()

            ProgressBar.Value = 65
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Modificando Empresa " & ValorAct

            If FormActivo(Form2) = "Activo" Then
                ' Modified is True only after the user has edited TextBox5, so an unchanged value
                ' skips ModificarEmpConex.
                If Form2.TextBox5.Modified = True Then
                    Conex.ModificarEmpConex()
                End If
            End If

            ProgressBar.Value = 70
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Configurando Parametros " & ValorAct

            If FormActivo(Form2) = "Activo" Then
                ' Rows(0) expects MostrarInstal to return at least one row for Estacion. With no
                ' rows, the exception ends the installation in the Catch. The Estatus string is
                ' compared numerically with 0, so "0" matches.
                If Conex.MostrarInstal(Estacion).Rows(0).Item("Estatus").ToString = 0 Then
                    ApiSaintWeb.ConsultarApiSaint(My.Settings.LicenSaintClient)
                    Email_Installer.Enviar_Correo_Installer()
                    Conex.InsertarRegInstal()
                End If
            End If

            'Crear Directorios  
            CrearDirectorios()
            ProgressBar.Value = 75
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Eliminando directorios versiones anteriores " & ValorAct

            Eliminar_Directorios_Versiones_Ant()

            'FIN
            ProgressBar.Value = 100
            Label.Refresh()
            ValorAct = CLng((ProgressBar.Value * 100) / ProgressBar.Maximum) & " %"
            Label.Text = "Conexión Exitosa al " & ValorAct
            Panel.Visible = False
            Label.Visible = False
            ProgressBar.Visible = False
            Conex.MostrarImagenEmpresa()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Instalando",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub
    Public Sub CrearDirectorios()
        Conex.CrearDirectorioConexiones()
    End Sub
    Public Sub Eliminar_Directorios_Versiones_Ant()
        Try
            ' The dots are removed from IdVersion, so "1.10.0" becomes 1100. A value that is still
            ' not numeric after removal throws and is handled in the Catch.
            Dim Version As Integer = Replace(IdVersion, ".", "")
            Dim VersionAnt As String = ""
            ' Older folders are removed only when the folder for the current IdVersion exists
            ' under C:\SOLDANEX.
            If IO.Directory.Exists("C:\SOLDANEX\FtpMall_V_" & IdVersion) Then
                ' Only folders directly under C:\SOLDANEX whose names contain FtpMall_V_ are
                ' examined.
                For Each foundFolder As String In My.Computer.FileSystem.GetDirectories("C:\SOLDANEX\", FileIO.SearchOption.SearchTopLevelOnly, "*FtpMall_V_*")
                    ' The digits of the whole path are joined in order, not only those of the
                    ' version part. "C:\SOLDANEX\FtpMall_V_1.9.0_bak2" gives 1902, which is above
                    ' 1100, so that folder is kept.
                    For Letra = 0 To foundFolder.Length - 1
                        Dim Letras As String = foundFolder(Letra)
                        Dim Numerico As Boolean
                        If Letras <> "" Then
                            Numerico = IsNumeric(Letras)
                            If Numerico = True Then
                                VersionAnt = VersionAnt & Letras
                            End If
                        End If
                    Next
                    ' All the digits are compared. With version 1100 ("1.10.0"), "FtpMall_V_1.9.0"
                    ' gives 190 and is deleted, while the current "FtpMall_V_1.10.0" gives 1100 and
                    ' is kept. A matching folder with no digits makes CInt fail and ends the loop.
                    If (CInt(VersionAnt) < Version) Then
                        ' The test is strictly lower, so the current folder, whose digits equal
                        ' Version, survives. DeleteAllContents also removes files and subfolders.
                        My.Computer.FileSystem.DeleteDirectory(foundFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                    ' VersionAnt is cleared so that each folder's digits are collected from
                    ' scratch.
                    VersionAnt = ""
                Next

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error eliminando directorios de versiones",
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Module
