' Checks license counters when the form loads, then shows pending sales from the selected database
' view in a grid and numbers each row with consecutive ids. On the send button, the rows are first
' recorded under a timestamp key. They are then written to a comma-separated text file in a fixed
' local folder and uploaded by FTP. If any step fails, the records stored under that key are
' passed to Ventas.EliminarRegistrosFTP. Bloquear disables the controls while Panel1 shows the
' progress bar and labels; Btn1 or Btn2 then unblock the form and hide the panel.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net

Public Class Form5
    ''' <summary>
    ''' Last id handed out by ActualizarIdMax, starting from Ventas.VerMaxID and rising by one per
    ''' grid row.
    ''' </summary>
    Private IDMAX As Integer

    Private Sub Form5_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Cultura Española del Idioma
        Application.CurrentCulture = New CultureInfo("es-ES")
        'Cambiar la configuracion Regional a Punto Decimal
        Utilitarios.Configuracion_Regional_Personalizado()

        Licencia.FechaSaint = Licencia.VerFechaSaint()

        'Verificar Licencia
        Dim DiasLic, DiasSinValidar, DiasLicApi, TipoLic As Integer
        DiasLic = Licencia.DiasLic()
        DiasSinValidar = Licencia.DiasSinValidar()
        DiasLicApi = Licencia.DiasLicApi()
        TipoLic = Licencia.TipoLic()

        ' The record is inserted only when the count is exactly 15, not on later days.
        If DiasSinValidar = 15 Then
            Licencia.InsertarReg()
        End If

        ' The branches are tested in order and only the first match runs. With DiasLic 10, TipoLic
        ' 1 and DiasSinValidar 70, only the 30-day warning shows; the 60-day and DiasLicApi checks
        ' are never reached, and that branch calls neither Activar nor Desactivar.
        If DiasLic <= 0 Then
            'Denegar el Acceso Total de la Aplicación
            Desactivar()
            Label1.Text = "Licencia Vencida"
            MsgBox("Licencia FTPMALL Vencida Llame a su representante Saint para su activación!!!", vbCritical)
        ElseIf DiasLic <= 30 And DiasLic >= 1 And TipoLic = 1 Then
            'Advertiremos al Cliente con 30 Días de Antelación
            Label1.Text = "Licencia " & DiasLic & " Dias"
            MsgBox("Su Licencia cuenta con " & DiasLic & " dias para su vencimiento" & Chr(13) & "Llame a su representante Saint para su recarga!!!", vbInformation)
        ElseIf DiasSinValidar >= 60 Then
            'Denegar el Acceso Total de la Aplicación
            Desactivar()
            Label1.Text = "Valide Licencia"
            MsgBox("Licencia con mas de 60 dias sin validar" & Chr(13) & "Presione Licenciamiento y valide", vbInformation)
        ElseIf DiasLicApi <= 0 Then
            Desactivar()
            Label1.Text = "Licencia Saint Vencida"
            MsgBox("Licencia Saint Vencida Llame a su representante Saint para su activación!!!", vbCritical)
        Else
            'La Licencia está Ok
            If TipoLic = 1 Then
                Label1.Text = "Licencia " & DiasLic & " Dias"
            Else
                ' Any TipoLic other than 1 is labelled as a demo.
                Label1.Text = "Licencia Demo " & DiasLic & " Dias"
            End If
            Activar()
        End If

        ' The Id column is added before any data source is set and is not bound to a data field,
        ' so it sits first at index 0. Its values come only from ActualizarIdMax.
        Dim COLUMNA As New DataGridViewTextBoxColumn
        GridVentas.Columns.Add(COLUMNA)
        COLUMNA.Name = "Id"
        COLUMNA.Width = 40
        COLUMNA.DisplayIndex = 0
        COLUMNA.Frozen = False

        CargarComboVista()
        FiltrarVistas()
    End Sub
    Sub FiltrarVistas()
        ' Needs CargarComboVista to have run first, as on load, because SelectedValue is the view
        ' name bound there.
        Dim DB As String = ComboBox1.SelectedValue.ToString
        GridVentas.DataSource = Ventas.MostrarVentas(DB, "20210101")
        verGridVentas()
        ActualizarIdMax()
    End Sub
    ''' <summary>
    ''' Numbers rows in grid order. Example: VerMaxID returns 120 and the grid has 3 rows, so the
    ''' rows get 121, 122 and 123, and IDMAX ends at 123.
    ''' </summary>
    Sub ActualizarIdMax()
        IDMAX = Ventas.VerMaxID
        For i As Integer = 0 To (GridVentas.Rows.Count - 1) Step 1
            GridVentas.Rows(i).Cells(0).Value = IDMAX + 1
            IDMAX = IDMAX + 1
        Next
    End Sub
    ''' <summary>
    ''' Builds an in-memory table so the combo shows the label while SelectedValue gives the view
    ''' name. Only these two views can be chosen.
    ''' </summary>
    Sub CargarComboVista()
        Dim tabla As New DataTable
        tabla.Columns.Add("Vista")
        tabla.Columns.Add("TipoVenta")
        tabla.Rows.Add("VW_ADM_VentasXDias_SOLDANEX_FTP", "Ventas por dia")
        tabla.Rows.Add("VW_ADM_VentasXHoras_SOLDANEX_FTP", "Ventas por hora")
        ComboBox1.DataSource = tabla
        ComboBox1.ValueMember = "Vista"
        ComboBox1.DisplayMember = "TipoVenta"
        ComboBox1.Text = "Ventas por dia"
    End Sub
    ''' <summary>
    ''' Columns are looked up by the names the views return. A name the selected view lacks yields
    ''' Nothing, and setting its header then throws.
    ''' </summary>
    Sub verGridVentas()
        GridVentas.Columns("Id").HeaderText = "Nro Transacción"
        GridVentas.Columns("NUMSERIE").HeaderText = "Nro Local"
        GridVentas.Columns("FECHA").HeaderText = "Fecha"
        GridVentas.Columns("TotalArticulos").HeaderText = "Total Articulos"
        GridVentas.Columns("TotalTransVentas").HeaderText = "Total Trans Ventas"
        GridVentas.Columns("TASA").HeaderText = "Tasa"
        GridVentas.Columns("TOTALBRUTO").HeaderText = "Total Ventas Brutas"
        GridVentas.Columns("TOTALIMPUESTOS").HeaderText = "Total Impuestos"
        GridVentas.Columns("TOTALNETO").HeaderText = "Total Neto"

        ''Ancho de Datagrid view
        GridVentas.Columns("Id").Width = 80
        GridVentas.Columns("NUMSERIE").Width = 60
        GridVentas.Columns("FECHA").Width = 60
        GridVentas.Columns("TotalArticulos").Width = 60
        GridVentas.Columns("TotalTransVentas").Width = 60
        GridVentas.Columns("TASA").Width = 60
        GridVentas.Columns("TOTALBRUTO").Width = 100
        GridVentas.Columns("TOTALIMPUESTOS").Width = 100
        GridVentas.Columns("TOTALNETO").Width = 100
        ' Column 3 is addressed by position, as Crear_Txt_Ventas does, so the same code covers
        ' whichever column sits fourth in the selected view.
        GridVentas.Columns(3).Width = 50

        ''Ocultar Columnas
        GridVentas.Columns("UltFechaE").Visible = False

        ' Turning off sorting stops a header click from reordering rows, so the grid order, the
        ' ids and the order written to the file stay the same.
        For Each columna As DataGridViewColumn In GridVentas.Columns
            Dim col As String = columna.Name
            columna.SortMode = DataGridViewColumnSortMode.NotSortable
            ' DIA and HORA keep the default alignment together with the id, serial and date
            ' columns; every other column is right-aligned as a number.
            If col <> "Id" And col <> "NUMSERIE" And col <> "FECHA" And col <> "DIA" And col <> "HORA" Then
                columna.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
        Next

    End Sub

    Private Sub ComboBox1_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBox1.SelectionChangeCommitted
        FiltrarVistas()
    End Sub

    ''' <summary>
    ''' Unlike Bloquear, the menu strip stays enabled, so its other items, such as license, can
    ''' still be used while access is denied.
    ''' </summary>
    Sub Desactivar()
        GridVentas.Enabled = False
        Button1.Enabled = False
        ComboBox1.Enabled = False
        ConfiguracionFTPToolStripMenuItem.Enabled = False
    End Sub

    ''' <summary>
    ''' Enables the same controls as Desbloquear.
    ''' </summary>
    Sub Activar()
        MenuStrip1.Enabled = True
        GridVentas.Enabled = True
        Button1.Enabled = True
        ComboBox1.Enabled = True
    End Sub
    ''' <summary>
    ''' Used while the text file is written, so the grid and the send button cannot be used until
    ''' Btn1 or Btn2 calls Desbloquear.
    ''' </summary>
    Sub Bloquear()
        MenuStrip1.Enabled = False
        GridVentas.Enabled = False
        Button1.Enabled = False
        ComboBox1.Enabled = False
    End Sub
    Sub Desbloquear()
        MenuStrip1.Enabled = True
        GridVentas.Enabled = True
        Button1.Enabled = True
        ComboBox1.Enabled = True
    End Sub
    Private Sub Crear_Txt_Ventas(ByVal DGV As DataGridView, ByVal Ruta As String, ByVal Progresbar As ProgressBar, ByVal Texto1 As Label, ByVal Texto2 As Label, ByVal Texto3 As Label, ByVal Boton1 As Button, ByVal Boton2 As Button)

        ' The writer is opened before the Try, so a bad path throws to the caller. Errors after
        ' this point are reported here and the partial file is deleted, so the caller finds no
        ' file to upload.
        Dim objWriter As New System.IO.StreamWriter(Ruta)
        Dim Contador As Integer = GridVentas.RowCount
        ' With the maximum set to the row count, the value i + 1 reaches the maximum on the last
        ' row.
        Progresbar.Maximum = Contador
        Progresbar.Minimum = 0
        Progresbar.Value = 0
        Dim porcientoBar As Integer

        Dim RegistroTXT As String
        Dim separador As String = ","

        Try

            Bloquear()
            Panel1.Visible = True
            GridVentas.Refresh()
            For i As Integer = 0 To DGV.Rows.Count - 1 Step 1
                Progresbar.Value = i + 1
                Dim FilaDVG As DataGridViewRow = DGV.Rows(i)
                ' Id, serial, date and the fourth column are written as they are. The numeric
                ' fields below have commas replaced by points, so no field can contain the comma
                ' used as the separator.
                Dim ID As String = FilaDVG.Cells("Id").Value.ToString
                Dim NUMSERIE As String = FilaDVG.Cells("NUMSERIE").Value.ToString
                Dim fecha As String = FilaDVG.Cells("FECHA").Value.ToString
                Dim DIA As String = FilaDVG.Cells(3).Value.ToString
                Dim TotalArticulos As String = Replace(FilaDVG.Cells("TotalArticulos").Value.ToString, ",", ".")
                Dim TotalTransVentas As String = Replace(Format(FilaDVG.Cells("TotalTransVentas").Value, ""), ",", ".")
                Dim Tipo_de_Cambio As String = Replace(Format(FilaDVG.Cells("TASA").Value, ""), ",", ".")
                Dim TotalBruto As String = Replace(FilaDVG.Cells("TOTALBRUTO").Value.ToString, ",", ".")
                Dim TotalImpuesto As String = Replace(FilaDVG.Cells("TOTALIMPUESTOS").Value.ToString, ",", ".")
                Dim total As String = Replace(FilaDVG.Cells("TOTALNETO").Value.ToString, ",", ".")
                ' Each line has ten fields in this fixed order, starting with the id assigned by
                ' ActualizarIdMax.
                RegistroTXT = ID & separador & NUMSERIE & separador & fecha & separador & DIA & separador & TotalArticulos & separador & TotalTransVentas & separador & Tipo_de_Cambio & separador & TotalBruto & separador & TotalImpuesto & separador & total

                objWriter.WriteLine(RegistroTXT)
                Texto1.Refresh()
                Texto2.Refresh()
                ' The division is in floating point and rounded on assignment to Integer. With 3
                ' rows this gives 33, 67 and 100. Contador is never zero here, because
                ' Button1_Click calls this only when the grid has rows.
                porcientoBar = 100 / Contador * (i + 1)
                Texto1.Text = "Id  " & ID & "  Fecha " & fecha
                Texto2.Text = porcientoBar & "%  Completado"
            Next

            Texto3.Text = Contador & " Registros creados para archivo FTP"


        Catch ex As Exception

            ' On error, Btn1 is hidden and Btn2 is shown. Btn2 only unblocks the form and does not
            ' reload the grid.
            MessageBox.Show(ex.Message, "Error al crear txt", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Texto3.Text = "Error en archivo TXT"
            Boton1.Visible = False
            Boton2.Visible = True
            objWriter.Close()
            File.Delete(Ruta)
        End Try
        objWriter.Close()

    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' With an empty grid nothing is recorded, written or uploaded.
        If GridVentas.RowCount > 0 Then

            ' Hour, minute and second are zero-padded, so sends at different times never share the
            ' key. For example, 9:05:03 ends in "090503".
            Dim HoraVenta As String = Format(Now, "yyMMddHHmmss")
            ' The file name uses day-first order, while the HoraVenta key above starts with the
            ' year. Both are taken from separate Now calls.
            Dim NameTXT As String = "Ventas" & Format(Now, "ddMMyyHHmmss") & ".txt"
            Dim Ruta As String = "C:\SOLDANEX\REG_FTPMALL\"
            Dim RutaTXT As String = Ruta & NameTXT

            ' Creating a folder that already exists is not an error, so this runs on every send.
            My.Computer.FileSystem.CreateDirectory(Ruta)

            ' Only the first configuration row is used, and an empty table stops the send before
            ' anything is recorded.
            Dim DatosFTPM As DataTable = ConexFTP.MostrarFTPMConf

            If DatosFTPM.Rows.Count > 0 Then
                Dim FTP_RUTA_PADRE As String = DatosFTPM.Rows(0)("FtpServ").ToString
                Dim FTP_USER As String = DatosFTPM.Rows(0)("FtpUser").ToString
                Dim FTP_PASS As String = Encriptacion.Desencriptar(DatosFTPM.Rows(0)("FtpPass").ToString)
                Dim Carpeta_Destino As String = DatosFTPM.Rows(0)("FtpCarp").ToString
                ' The server value, folder and file name are joined with "/", so the server value
                ' must be a full ftp URI for the request created in SubirArchivoFTP.
                Dim FTP_RUTA As String = FTP_RUTA_PADRE & "/" & Carpeta_Destino & "/" & NameTXT

                ' The rows are recorded before any file exists. A non-empty return is treated as
                ' an error message, and this step and each later failure hand the same HoraVenta
                ' to Ventas.EliminarRegistrosFTP before leaving.
                Dim HayRegistros As String = Ventas.InsertarRegistrosFTP(HoraVenta, GridVentas, ProgressBar1, Label7, Label6, Label8, Btn1, Btn2)
                If HayRegistros <> "" Then
                    MsgBox(HayRegistros, vbCritical)
                    Ventas.EliminarRegistrosFTP(HoraVenta)
                    Exit Sub
                Else
                    Me.Crear_Txt_Ventas(GridVentas, RutaTXT, ProgressBar1, Label7, Label6, Label8, Btn1, Btn2)
                    ' Crear_Txt_Ventas deletes the file when writing fails, so a missing file here
                    ' means that step failed.
                    If File.Exists(RutaTXT) = False Then
                        MsgBox("Archivo TXT no se creo en ruta establecida!!!", vbCritical)
                        Ventas.EliminarRegistrosFTP(HoraVenta)
                        Exit Sub
                    Else
                        'Subir archivo TXT
                        Dim Resultado As String = SubirArchivoFTP(FTP_RUTA, FTP_USER, FTP_PASS, RutaTXT, ProgressBar1, Label7, Label6, Label8, Btn1, Btn2)
                        If Resultado <> "" Then
                            MsgBox(Resultado, vbCritical)
                            Ventas.EliminarRegistrosFTP(HoraVenta)
                            Exit Sub
                        Else
                            ' Only a full success reloads the grid, which renumbers the rows from
                            ' the new VerMaxID, and then closes the panel. After a failure the
                            ' panel stays open until Btn1 or Btn2 is clicked.
                            FiltrarVistas()
                            Panel1.Visible = False
                            Activar()
                        End If
                    End If
                End If
            Else
                MsgBox("Debe Configurar conexión FTP", vbCritical)
            End If
        Else
            MsgBox("No tiene registros pendientes", vbExclamation)
        End If

    End Sub

    ''' <summary>
    ''' Returns "" on success or an error message, and never throws. The progress values are fixed
    ''' steps, not measured transfer. Because the maximum is 100, porcientoBar always equals the bar
    ''' value.
    ''' </summary>
    Public Function SubirArchivoFTP(ByVal FTP_RUTA As String, ByVal FTP_USER As String, ByVal FTP_PASS As String, ByVal RutaTXT As String, ByVal Progresbar As ProgressBar, ByVal Texto1 As Label, ByVal Texto2 As Label, ByVal Texto3 As Label, ByVal Boton1 As Button, ByVal Boton2 As Button) As String
        Dim Resultado As String
        Progresbar.Maximum = 100
        Progresbar.Minimum = 0
        Progresbar.Value = 0
        Dim porcientoBar As Integer

        Try
            Progresbar.Value = 5
            porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
            Texto2.Text = porcientoBar & "%  Completado"
            Texto1.Text = "Comprobando conexión FTP"

            ' Missing connection data is thrown as an exception, so it reaches the same catch
            ' block and message as a network error.
            If FTP_USER = "" Or FTP_PASS = "" Or FTP_RUTA = "" Then
                Throw New ArgumentException("No existen datos de conexión FTP!!!")
            End If

            Progresbar.Value = 10
            porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
            Texto2.Text = porcientoBar & "%  Completado"
            Texto1.Text = "Creando Carpeta FTP"
            Texto2.Refresh()
            Texto1.Refresh()

            'Empezamos la subida del archivo
            Dim RequestFTP As FtpWebRequest = WebRequest.Create(FTP_RUTA)
            Progresbar.Value = 20
            porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
            Texto2.Text = porcientoBar & "%  Completado"
            Texto1.Text = "Certificando credenciales en servidor"
            Texto2.Refresh()
            Texto1.Refresh()
            'Establecemos las credentiales de la cuenta porque la mayoria de servidores FTP no son anonimos
            RequestFTP.Credentials = New NetworkCredential(FTP_USER, FTP_PASS)
            Progresbar.Value = 30
            porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
            Texto2.Text = porcientoBar & "%  Completado"
            Texto1.Text = "Revisando Metodo"
            Texto2.Refresh()
            Texto1.Refresh()
            'Establecemos el método de conexión
            RequestFTP.Method = "STOR"
            Progresbar.Value = 50
            porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
            Texto2.Text = porcientoBar & "%  Completado"
            Texto1.Text = "Abriendo archivo binario en ruta"
            Texto2.Refresh()
            Texto1.Refresh()
            'Leemos el archivo a subir
            Dim archivo() As Byte = File.ReadAllBytes(RutaTXT)
            Progresbar.Value = 60
            porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
            Texto2.Text = porcientoBar & "%  Completado"
            Texto1.Text = "Cargando datos en servidor FTP"
            Texto2.Refresh()
            Texto1.Refresh()
            ' The connection and login happen when the request stream is opened, so bad
            ' credentials or an unreachable server fail here.
            Using Request As Stream = RequestFTP.GetRequestStream
                Progresbar.Value = 80
                porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
                Texto2.Text = porcientoBar & "%  Completado"
                Texto1.Text = "Escribiendo en archivo FTP"
                Texto2.Refresh()
                Texto1.Refresh()
                Request.Write(archivo, 0, archivo.Length)
                Progresbar.Value = 100
                porcientoBar = Progresbar.Value * 100 / Progresbar.Maximum
                Texto2.Text = porcientoBar & "%  Completado"
                Texto1.Text = "Cerrando archivo FTP en servidor"
                Texto2.Refresh()
                Texto1.Refresh()
                'Cerramos los streams de subida del archivo
                Request.Close()
            End Using
            Resultado = ""
        Catch ex As Exception
            Texto3.Text = "Error en archivo FTP"
            Boton2.Visible = True
            Resultado = "Error al subir Registros a la nube" & vbNewLine & ex.Message
        End Try
        Return Resultado
    End Function

    Private Sub ConexiónToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConexiónToolStripMenuItem.Click
        Form2.ShowDialog()
        Form2.Close()
    End Sub

    Private Sub Form5_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Closing this form also closes Form1.
        Form1.Close()
    End Sub

    Private Sub LicenciaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicenciaToolStripMenuItem.Click
        Form4.ShowDialog()
        Form4.Close()
    End Sub

    Private Sub Btn1_Click(sender As Object, e As EventArgs) Handles Btn1.Click
        Desbloquear()
        Panel1.Visible = False
        Panel1.Refresh()
        FiltrarVistas()
    End Sub

    Private Sub Btn2_Click(sender As Object, e As EventArgs) Handles Btn2.Click
        Desbloquear()
        Panel1.Visible = False
    End Sub

    Private Sub ConexiónFTPToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConexiónFTPToolStripMenuItem.Click
        Form28.ShowDialog()
        Form28.Close()
        ' The dialog runs only when Form28 leaves both user flags set to "1". The grid is then
        ' reloaded, so any configuration change shows at once.
        If Usuarios.CodNivl = "1" And Usuarios.Autorizado = "1" Then
            Form7.ShowDialog()
            Form7.Close()
            FiltrarVistas()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same Form28 check as the FTP connection item, then reloads the grid after Form6
    ''' closes.
    ''' </summary>
    Private Sub VistaVentasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VistaVentasToolStripMenuItem.Click
        Form28.ShowDialog()
        Form28.Close()
        If Usuarios.CodNivl = "1" And Usuarios.Autorizado = "1" Then
            Form6.ShowDialog()
            Form6.Close()
            FiltrarVistas()
        End If
    End Sub
End Class
