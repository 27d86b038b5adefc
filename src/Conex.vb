' Manages the application's saved database connections and its SQL Server bookkeeping. Connection
' profiles live in an encrypted, pipe-delimited text file under C:\SOLDANEX. MostrarConexiones
' loads that file into a DataTable, the edit routines change rows, and GuardarTablaEnTxT writes
' the whole table back. CadConexDLL takes the row whose Status is "1", tests it, and stores its
' connection string in ConxSQL. The routines that call Conexion open the shared cnn with ConxSQL
' and close it in a Finally block, so ConxSQL must be set first. The setup routines create
' database FTPMALL, then tables DMXPARAM and FTPMInstal, and other routines read company data from
' SACONF.
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports System.IO
Module Conex

    Public Txt_Conex As String
    ''' <summary>
    ''' Shared command object that MostrarSaconf, MostrarRegionesSaconf, MostrarParamInstal and
    ''' MostrarInstal reassign; the other routines declare a local cmd that hides it.
    ''' </summary>
    Public cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
    ''' <summary>
    ''' Shared connection. Each Conexion call replaces it with a new SqlConnection, so only the most
    ''' recently opened one is reachable through this field.
    ''' </summary>
    Public cnn As SqlClient.SqlConnection = New SqlClient.SqlConnection

    ''' <summary>
    ''' Connection string used by Conexion. It starts from the saved setting, and CadConexDLL
    ''' replaces and saves it, possibly as Nothing.
    ''' </summary>
    Public ConxSQL As String = My.Settings.ConxSQL
    Public PaisAct As String
    Public Directorio As String = "C:\SOLDANEX"
    Public conx As String
    ''' <summary>
    ''' Dotted version text. The routines below remove the dots and use the digits as a number, so
    ''' "1.2.3" becomes 123.
    ''' </summary>
    Public IdVersion As String
    Public ActVersion As Integer
    ''' <summary>
    ''' Company image filled by MostrarImagenEmpresa from the first SACONF row, or set to Nothing
    ''' when reading it fails.
    ''' </summary>
    Public ImagEmp As Drawing.Image
    ''' <summary>
    ''' Text table of connection profiles. Each line is a row, each cell is encrypted on its own and
    ''' cells are joined by "|", and the first line holds the column names.
    ''' </summary>
    Public Dir_ConexApp As String = Directorio & "\ConexApp.dll"
    ''' <summary>
    ''' Keeps at most the first 10 characters of the computer name. This value is the station key in
    ''' FTPMInstal and is compared with the server's machine name, cut the same way.
    ''' </summary>
    Public Estacion As String = Trim(Mid(My.Computer.Name, 1, 10))

    ''' <summary>
    ''' Opens a fresh connection from ConxSQL into cnn and returns True. On failure it shows a
    ''' message and returns False. The routines here ignore the result, so a failed open surfaces
    ''' inside their own Try as an error from the command on a closed connection.
    ''' </summary>
    Public Function Conexion() As Boolean
        Try
            cnn = New SqlClient.SqlConnection(ConxSQL)
            cnn.Open()
            Return True
        Catch ex As Exception
            MsgBox("Sin conexión a base de datos", vbInformation, "Alerta de conexión")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Connects through ConxSQL, switches to master and creates database FTPMALL only if
    ''' sysdatabases has no entry with that name, so repeated runs do nothing.
    ''' CrearTablaInstalaciones and InsertarRegInstal USE this database, so this must run before
    ''' them.
    ''' </summary>
    Public Sub CrearBaseDatos()
        Conexion()
        Dim query As String = "USE [master]
              IF NOT EXISTS (SELECT * FROM sysdatabases WHERE (name = 'FTPMALL')) 
              BEGIN
	          CREATE DATABASE FTPMALL
              END"

        Dim comando As New SqlCommand(query, cnn)

        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Base de Datos", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    Public Sub CrearTablaParametros()
        ' Implicit conversion of the dot-free text to Integer. "2.0.5" gives 205, while any
        ' non-digit left in IdVersion makes this line throw, outside the Try.
        Dim version As Integer = Replace(IdVersion, ".", "")
        Conexion()
        ' Creates DMXPARAM when absent, then upserts the FTPMALL row. An existing row only gets
        ' the new IdVersion, while Serial and FechaI are set once, when the row is inserted.
        Dim query As String = "IF OBJECT_ID (N'dbo.DMXPARAM', N'U') IS NULL
    BEGIN
        CREATE TABLE DMXPARAM(
            App VARCHAR(60) PRIMARY KEY NOT NULL,
            Serial VARCHAR(40),
			IdVersion INT,
			FechaI DATETIME);
    END;
MERGE DMXPARAM
    USING (SELECT 'FTPMALL' AS App) AS SRC ON SRC.App = DMXPARAM.App
        WHEN MATCHED THEN
            UPDATE SET IdVersion = '" & version & "'
        WHEN NOT MATCHED THEN
            INSERT (App,Serial,IdVersion,FechaI) VALUES ('FTPMALL',@Serial,'" & version & "',GETDATE());"

        Dim comando As New SqlCommand(query, cnn)
        ' A Nothing serial in the settings is sent as an empty string, so the parameter always has
        ' a value.
        comando.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))

        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de parametros", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Creates the directory if needed and, only when the connection file does not exist yet,
    ''' writes its header: the nine column names, each encrypted, joined by "|" with no newline.
    ''' This gives MostrarConexiones a table with columns and no rows.
    ''' </summary>
    Public Sub CrearDirectorioConexiones()
        Dim separador As String = "|"
        Try
            My.Computer.FileSystem.CreateDirectory(Directorio)
            Dim columnas As String() = Split("Descrip|DesIstan|DesBD|Usuario|Pass|CadConex|Pais|App|Status", "|")
            If Not System.IO.File.Exists(Dir_ConexApp) Then
                Dim writer As New StreamWriter(Dir_ConexApp)
                Dim lastcolumn As Integer = columnas.Count - 1
                For column As Integer = 0 To columnas.Count - 1
                    ' Clears the separator before the last column, so the header never ends with a
                    ' trailing "|".
                    If column = lastcolumn Then separador = ""
                    writer.Write(Encriptacion.Encriptar(columnas(column)) & separador)
                Next
                writer.Close()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al crear directorio de conexiones", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        separador = "|"
    End Sub

    ''' <summary>
    ''' Sets Status to "0" on every FTPMALL row that currently has "1" and saves the file, leaving
    ''' rows of other apps unchanged. If the file cannot be loaded, the Nothing table makes the loop
    ''' throw, and the catch shows a message.
    ''' </summary>
    Public Sub ModificarStatus()
        Try
            Dim CadConexStatus As DataTable = MostrarConexiones()
            ' Position of the Status column found by name; if no column has that name it stays 0
            ' and the first column would be overwritten.
            Dim colStatus As Integer = 0
            For Each dc As DataColumn In CadConexStatus.Columns
                If dc.ColumnName = "Status" Then
                    colStatus = CadConexStatus.Columns.IndexOf(dc)
                End If
            Next
            Dim ArregloStatus() As DataRow = CadConexStatus.Select("Status='1' AND App='FTPMALL'")
            For Each fila As DataRow In ArregloStatus
                fila.SetField(Of String)(colStatus, "0")
            Next
            GuardarTablaEnTxT(CadConexStatus)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al modificar Status de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the row with the given connection string the active one. ModificarStatus first clears
    ''' every FTPMALL status and saves, then the file is reloaded so the "1" is set on top of that
    ''' saved state.
    ''' </summary>
    Public Sub CambiarStatusConexActual(ByRef Cadena As String)
        ModificarStatus()
        Try
            Dim CadConexStatus As DataTable = MostrarConexiones()
            Dim colStatus As Integer = 0
            For Each dc As DataColumn In CadConexStatus.Columns
                If dc.ColumnName = "Status" Then
                    colStatus = CadConexStatus.Columns.IndexOf(dc)
                End If
            Next
            ' Doubling single quotes keeps the DataTable filter literal valid, so a value such as
            ' ab'c is matched as 'ab''c'.
            Dim ArregloStatus() As DataRow = CadConexStatus.Select("CadConex='" & Replace(Cadena, "'", "''") & "' AND App='FTPMALL'")
            For Each fila As DataRow In ArregloStatus
                fila.SetField(Of String)(colStatus, "1")
            Next
            GuardarTablaEnTxT(CadConexStatus)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al cambiar status conexion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the connection typed in Form2 as the active profile. Other FTPMALL rows are cleared
    ''' first, and the saved row gets Status "1", either by updating the first row with the same
    ''' connection string or by appending a new one.
    ''' </summary>
    Public Sub InsertarRegConex()
        ModificarStatus()
        Try
            Dim tabla As DataTable = MostrarConexiones()
            ' Same format CadConexDLL builds, e.g. TextBox1 "SRV1" and TextBox2 "BD1" give "Data
            ' Source=SRV1; initial catalog = BD1; user id =...; password =...". Rows are matched
            ' on this exact text.
            Dim NuevaCadConex As String = "Data Source=" & Form2.TextBox1.Text & "; initial catalog = " & Form2.TextBox2.Text & "; user id =" & Form2.TextBox3.Text & "; password =" & Form2.TextBox4.Text
            Dim flgExist As Integer = 0
            Dim contador As Integer = 0

            For x As Integer = 0 To tabla.Rows.Count - 1
                Dim fila As DataRow = tabla.Rows(x)
                ' Only the first match is kept; any later duplicates remain with Status "0" after
                ' ModificarStatus.
                If fila.Item("CadConex") = NuevaCadConex And fila.Item("App") = "FTPMALL" Then
                    flgExist = 1
                    contador = x
                    Exit For
                End If
            Next
            ' CadConex is not rewritten here because the match proved it already equals
            ' NuevaCadConex.
            If flgExist > 0 Then
                Dim filaUP As DataRow = tabla.Rows(contador)
                filaUP.Item("Descrip") = Form2.TextBox5.Text
                filaUP.Item("DesIstan") = Form2.TextBox1.Text
                filaUP.Item("DesBD") = Form2.TextBox2.Text
                filaUP.Item("Usuario") = Form2.TextBox3.Text
                filaUP.Item("Pass") = Form2.TextBox4.Text
                filaUP.Item("Pais") = Form2.ComboBox1.Text
                filaUP.Item("App") = "FTPMALL"
                filaUP.Item("Status") = "1"
            Else
                Dim row As DataRow = tabla.NewRow
                row.Item("Descrip") = Form2.TextBox5.Text
                row.Item("DesIstan") = Form2.TextBox1.Text
                row.Item("DesBD") = Form2.TextBox2.Text
                row.Item("Usuario") = Form2.TextBox3.Text
                row.Item("Pass") = Form2.TextBox4.Text
                row.Item("CadConex") = NuevaCadConex
                row.Item("Pais") = Form2.ComboBox1.Text
                row.Item("App") = "FTPMALL"
                row.Item("Status") = "1"
                tabla.Rows.Add(row)
            End If
            GuardarTablaEnTxT(tabla)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al insertar registro de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the header line, then one line per row, every cell encrypted and joined by "|". No
    ''' newline follows the last row, because MostrarConexiones would read a trailing newline as an
    ''' extra empty row. A table with no rows writes the header alone, as CrearDirectorioConexiones
    ''' does.
    ''' </summary>
    Public Sub GuardarTablaEnTxT(ByRef DataTable As DataTable)
        Try
            If DataTable.Rows.Count > 0 Then
                Using sw As StreamWriter = New StreamWriter(Dir_ConexApp)

                    ' Stops one short of the last column, which is written separately with a
                    ' newline instead of "|".
                    For FClmn As Integer = 0 To DataTable.Columns.Count - 2

                        sw.Write(Encriptacion.Encriptar(DataTable.Columns(FClmn).ColumnName) + "|")

                    Next
                    sw.Write(Encriptacion.Encriptar(DataTable.Columns(DataTable.Columns.Count - 1).ColumnName) & _
                             System.Environment.NewLine)

                    For FFila As Integer = 0 To DataTable.Rows.Count - 2

                        For FClmn As Integer = 0 To DataTable.Columns.Count - 2

                            sw.Write(Encriptacion.Encriptar(DataTable.Rows(FFila)(FClmn).ToString()) + "|")

                        Next
                        sw.Write(Encriptacion.Encriptar(DataTable.Rows(FFila)(DataTable.Columns.Count - 1).ToString()) & _
                                 System.Environment.NewLine)

                    Next
                    For FClmn As Integer = 0 To DataTable.Columns.Count - 2

                        sw.Write(Encriptacion.Encriptar(DataTable.Rows(DataTable.Rows.Count - 1)(FClmn).ToString()) & _
                             "|")

                    Next
                    sw.Write(Encriptacion.Encriptar(DataTable.Rows(DataTable.Rows.Count - 1)(DataTable.Columns.Count - 1).ToString()))

                End Using
            Else
                File.WriteAllText(Dir_ConexApp, String.Join("|", DataTable.Columns.Cast(Of DataColumn).Select(Function(c) Encriptacion.Encriptar(c.ColumnName))))
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al guardar Tabla en TxT_Conex", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the current dot-free version, e.g. "3.1" as 31, in the FTPMALL row of DMXPARAM. It
    ''' only updates, so if that row is missing nothing changes. The value is sent as text and
    ''' converted by SQL Server into the INT column.
    ''' </summary>
    Public Sub CambiarVersion()
        Dim versionFormat As String
        Conexion()
        Dim NumVersion As String = Replace(IdVersion, ".", "")

        versionFormat = "UPDATE DMXPARAM SET IdVersion=@IdVersion WHERE App='FTPMALL'"
        Dim cmd As New SqlClient.SqlCommand(versionFormat, cnn)
        cmd.Parameters.AddWithValue("@IdVersion", If(NumVersion, ""))
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al guardar versión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores one less than the current version, e.g. IdVersion "3.1" writes 30. MostrarParamInstal
    ''' seeds a new row with this same value, while CrearTablaParametros and CambiarVersion store
    ''' the version itself.
    ''' </summary>
    Public Sub ResetVersion()
        Dim versionFormat As String
        Conexion()
        Dim NumVersion As Integer = Replace(IdVersion, ".", "")
        versionFormat = "UPDATE DMXPARAM SET IdVersion='" & NumVersion - 1 & "' WHERE App='FTPMALL'"
        Dim cmd As New SqlClient.SqlCommand(versionFormat, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al hacer reset versión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the connection table from the file: the header line becomes the column names and
    ''' every following line becomes a row of decrypted cells. A missing file returns Nothing
    ''' without a message, and any error shows a message and returns Nothing.
    ''' </summary>
    Public Function MostrarConexiones() As DataTable
        Try
            Dim contenido As String = String.Empty

            Dim filas As String()
            Dim table As New DataTable

            If System.IO.File.Exists(Dir_ConexApp) Then
                contenido = IO.File.ReadAllText(Dir_ConexApp)
            Else
                Return Nothing
            End If

            ' Splits on the exact Environment.NewLine sequence, keeping empty entries, so the
            ' number of rows follows the number of line breaks in the file.
            filas = contenido.Split(New String() {Environment.NewLine}, StringSplitOptions.None)

            'Cargo el encabezado con nombres de columna
            For celda As Integer = 0 To filas(0).Split("|").Length - 1
                Dim txtCelda As String = Encriptacion.Desencriptar(filas(0).Split("|")(celda))
                table.Columns.Add(txtCelda)
            Next

            For fila As Integer = 1 To filas.Length - 1
                Dim dr As DataRow = table.NewRow()

                For celda As Integer = 0 To filas(fila).Split("|").Length - 1
                    ' A line with fewer cells than the header leaves its remaining columns empty.
                    ' A line with more cells raises an error, which is caught below, so the whole
                    ' load returns Nothing.
                    If celda <= table.Columns.Count - 1 Then
                        dr(celda) = Encriptacion.Desencriptar(filas(fila).Split("|")(celda))
                    Else
                        Throw New Exception("El número de columnas en fila " & fila & "es mayor que la cantidad de columnas en el encabezado.")
                    End If
                Next
                table.Rows.Add(dr)
            Next
            Return table
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexiones", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies only the FTPMALL rows of the file into a new table; the filter runs on the loaded
    ''' DataTable, not on SQL Server.
    ''' </summary>
    Public Function MostrarConexionesAPP() As DataTable
        Try
            Return New DataView(MostrarConexiones, "App='FTPMALL'", Nothing, DataViewRowState.CurrentRows).ToTable
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexiones APP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the FTPMALL rows whose CadConex equals the given text, with quotes doubled for the
    ''' filter, as a new table. It has zero rows when nothing matches.
    ''' </summary>
    Public Function MostrarConeXActiva(ByVal Cadena_F As String) As DataTable
        Try
            Return New DataView(MostrarConexiones, "CadConex ='" & Replace(Cadena_F, "'", "''") & "' AND App='FTPMALL'", Nothing, DataViewRowState.CurrentRows).ToTable
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexión activa", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the FTPMALL rows marked active. CadConexDLL reads only the first of them.
    ''' </summary>
    Public Function MostrarConexEstatus1() As DataTable
        Try
            Return New DataView(MostrarConexiones, "Status ='1' AND App='FTPMALL'", Nothing, DataViewRowState.CurrentRows).ToTable
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar conexión activa", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the name in Form2.TextBox5 into Descrip of every FTPMALL row with the same instance
    ''' and database as TextBox1 and TextBox2, whatever its user or password, then saves the file.
    ''' </summary>
    Public Sub ModificarEmpConex()
        Try
            Dim CadConexNomEmp As DataTable = MostrarConexiones()
            Dim colDescrip As Integer = 0
            For Each dc As DataColumn In CadConexNomEmp.Columns
                If dc.ColumnName = "Descrip" Then
                    colDescrip = CadConexNomEmp.Columns.IndexOf(dc)
                End If
            Next
            Dim ArregloDescrip() As DataRow = CadConexNomEmp.Select("DesIstan='" & Replace(Form2.TextBox1.Text, "'", "''") & "' AND DesBD='" & Replace(Form2.TextBox2.Text, "'", "''") & "' AND App='FTPMALL'")
            For Each j As DataRow In ArregloDescrip
                j.SetField(Of String)(colDescrip, Form2.TextBox5.Text)
            Next
            GuardarTablaEnTxT(CadConexNomEmp)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al modificar Nombre de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes from the file every FTPMALL row whose connection string equals that of a selected
    ''' row in Form3.Conexiones.
    ''' </summary>
    Public Sub BorrarConexion()
        Try
            If Form3.Conexiones.SelectedRows.Count > 0 Then
                Dim Cadena As String
                For i As Integer = 0 To Form3.Conexiones.Rows.Count - 1
                    If Form3.Conexiones.Rows(i).Selected = True Then
                        Cadena = Convert.ToString(Form3.Conexiones.Rows(i).Cells("CadConex").Value)
                        ' The file is reloaded and saved once per selected grid row, so each
                        ' deletion is already on disk when the next row is processed.
                        Dim tabla As DataTable = MostrarConexiones()
                        Dim arrayBorrar() As DataRow = tabla.Select("CadConex ='" & Replace(Cadena, "'", "''") & "' AND App='FTPMALL'")
                        For Each borrado As DataRow In arrayBorrar
                            tabla.Rows.Remove(borrado)
                        Next
                        tabla.AcceptChanges()
                        GuardarTablaEnTxT(tabla)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al eliminar registro de conexión", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Creates FTPMInstal in FTPMALL if it is absent; FTPMALL must already exist, which
    ''' CrearBaseDatos ensures. CodPC is an identity key, so stations are matched by Estacion, not
    ''' by CodPC.
    ''' </summary>
    Public Sub CrearTablaInstalaciones()
        Conexion()
        Dim query As String = "USE FTPMALL 
                 IF OBJECT_ID (N'dbo.FTPMInstal', N'U') IS NULL
                 CREATE TABLE FTPMInstal(
                 CodPC INT IDENTITY(1,1) PRIMARY KEY NOT NULL, 
                 Estacion VARCHAR(60), 
                 IP VARCHAR(40),
				 EsServidor INT,
                 Estatus INT)"

        Dim comando As New SqlCommand(query, cnn)

        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de instalación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Asks SQL Server for its host machine name. It returns "" when the query yields no row and
    ''' Nothing on error; the reader is left open, but closing cnn in Finally also ends it.
    ''' </summary>
    Public Function NombreServSQL() As String
        Try
            Conexion()
            Dim nombreServidor As String = ""
            Dim q As String = "SELECT SERVERPROPERTY('MachineName') AS Servidor"
            Dim cmd As New SqlClient.SqlCommand(q, cnn)
            Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()

            If dr.Read() Then
                nombreServidor = dr("Servidor").ToString
            End If
            ' Finally still runs after this Return, so the connection is closed before the caller
            ' gets the name.
            Return nombreServidor
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error comprobando nombre de servidor", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Registers this workstation in FTPMInstal, keyed on Estacion. EsServidor is 1 only when the
    ''' station name equals the SQL Server machine name, cut to 10 characters like Estacion. A new
    ''' row starts with Estatus 0, and later registrations of the same station set it to 1 and
    ''' refresh IP.
    ''' </summary>
    Public Sub InsertarRegInstal()
        ' NombreServSQL opens and closes its own connection, so Conexion has to run again
        ' afterwards to reopen cnn for the MERGE.
        Dim NombSQL As String = NombreServSQL()
        Conexion()
        Dim query As String = "USE FTPMALL
				  DECLARE @NOMSERV AS VARCHAR(40)
				  DECLARE @NOMESTA AS VARCHAR(40)
				  DECLARE @ESSERVID AS VARCHAR(1)
				  SET @NOMESTA= @Estacion
				  SET @NOMSERV= @NombSQL
				  IF @NOMSERV=@NOMESTA 
				  BEGIN
				  SET @ESSERVID='1' 
				  END
				  ELSE
				  BEGIN
				  SET @ESSERVID='0'
				  END;
                  MERGE FTPMInstal
                  USING (SELECT @NOMESTA AS Estacion) AS SRC ON SRC.Estacion = FTPMInstal.Estacion
                  WHEN MATCHED THEN
                  UPDATE SET IP = @IP, Estatus = '1', EsServidor=@ESSERVID
                  WHEN NOT MATCHED THEN
                  INSERT (Estacion,IP,EsServidor,Estatus) VALUES (@NOMESTA,@IP,@ESSERVID,'0');"

        Dim comando As New SqlCommand(query, cnn)
        comando.Parameters.AddWithValue("@Estacion", If(Estacion, ""))
        ' Cut to 10 characters and trimmed exactly as Estacion is, so the server's own machine
        ' compares equal, e.g. a 14-character name matches the station field holding its first 10.
        comando.Parameters.AddWithValue("@NombSQL", Trim(Mid(If(NombSQL, ""), 1, 10)))
        comando.Parameters.AddWithValue("@IP", If(MiIp(), ""))

        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Insertar Instalación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns every row of SACONF. It connects with ConxSQL, so CadConexDLL must set ConxSQL
    ''' before calling it.
    ''' </summary>
    Public Function MostrarSaconf() As DataTable
        Try
            Conexion()
            cmd = New SqlClient.SqlCommand("SELECT * FROM SACONF")
            cmd.Connection = cnn
            ' For a plain SELECT, ExecuteNonQuery returns -1, which VB treats as True, so this
            ' branch is taken. Fill then runs the query again to load the rows.
            If cmd.ExecuteNonQuery Then
                Using dt As New DataTable()
                    Using sda As New SqlClient.SqlDataAdapter(cmd)
                        sda.Fill(dt)
                        Return dt
                    End Using
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error mostrando SACONF", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the named column from the first SACONF row, or "" when the table is empty. An
    ''' unknown column or a DBNull value, which cannot convert to String, shows a message and
    ''' returns Nothing.
    ''' </summary>
    Public Function VerCampoSaconf(ByRef Nombre_Campo As String) As String
        Conexion()
        Dim contenido As String = ""
        Dim query As String = "SELECT * FROM SACONF"
        Dim cmd As New SqlClient.SqlCommand(query, cnn)
        Try
            Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
            If dr.Read() Then
                contenido = dr(Nombre_Campo)
            End If
            Return contenido
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar campo SACONF", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Turns the region codes of SACONF into descriptions through left joins, so a code with no
    ''' match still yields the row with "" in that column instead of dropping it.
    ''' </summary>
    Public Function MostrarRegionesSaconf() As DataTable
        Try
            Conexion()
            cmd = New SqlClient.SqlCommand("SELECT 
                                  IsNull(B.Descrip,'') Pais,
                                  IsNull(C.Descrip,'') Estado,
                                  IsNull(D.Descrip,'') Ciudad,
                                  IsNull(E.Descrip,'') Municipio 
                                  FROM SACONF A 
                                  Left Join SAPAIS B On A.Pais = B.Pais 
                                  Left Join SAESTADO C On A.Estado = C.Estado 
                                  Left Join SACIUDAD D On A.Ciudad = D.Ciudad 
                                  Left Join SAMUNICIPIO E On A.Municipio = E.Municipio")

            cmd.Connection = cnn
            If cmd.ExecuteNonQuery Then
                Using dt As New DataTable()
                    Using sda As New SqlClient.SqlDataAdapter(cmd)
                        sda.Fill(dt)
                        Return dt
                    End Using
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' This message shows no exception details, unlike the other handlers here.
            MsgBox("Error al mostrar regiones de SACONF", vbInformation, "Alerta de comando")
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Ensures DMXPARAM and its FTPMALL row exist, then returns that row. A new row gets the
    ''' version minus one, e.g. "3.1" stores 30; an existing row is returned unchanged.
    ''' </summary>
    Public Function MostrarParamInstal() As DataTable
        Try
            Dim version As Integer = Replace(IdVersion, ".", "")
            Conexion()
            cmd = New SqlClient.SqlCommand("IF OBJECT_ID (N'dbo.DMXPARAM', N'U') IS NULL
                                  BEGIN
                                  CREATE TABLE DMXPARAM(
	 			                  App VARCHAR(60) PRIMARY KEY NOT NULL,
	 			                  Serial VARCHAR(40),
	 			                  IdVersion INT,
	 			                  FechaI DATETIME);
		  		                  END;
                                  IF NOT EXISTS(SELECT * FROM DMXPARAM WHERE App='FTPMALL')
                                  INSERT INTO DMXPARAM (App,Serial,IdVersion,FechaI) VALUES ('FTPMALL',@Serial,'" & version - 1 & "',GETDATE());
                                  SELECT * FROM DMXPARAM WHERE App='FTPMALL';")

            cmd.Connection = cnn
            cmd.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))
            ' The batch runs here and again in Fill. IF NOT EXISTS stops the second run from
            ' inserting a duplicate row, and only Fill's result set is returned.
            If cmd.ExecuteNonQuery Then
                Using dt As New DataTable()
                    Using sda As New SqlClient.SqlDataAdapter(cmd)
                        sda.Fill(dt)
                        Return dt
                    End Using
                End Using
            Else
                Return Nothing
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al ejecutar Query Mostrar DMXPARAM", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Loads the Imagen bytes of the first SACONF row into ImagEmp. When the table is empty,
    ''' ImagEmp keeps its previous value.
    ''' </summary>
    Public Sub MostrarImagenEmpresa()
        Try
            Conexion()
            Dim q As String = "SELECT * FROM SACONF"
            Dim cmd As New SqlClient.SqlCommand(q, cnn)
            Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()

            If dr.Read() Then
                Dim bytes() As Byte = dr("Imagen")
                Using ms As New IO.MemoryStream(bytes)
                    ' Copying into a new Bitmap gives an image that no longer depends on the
                    ' MemoryStream, which is disposed when the Using block ends.
                    ImagEmp = New Bitmap(Image.FromStream(ms))
                End Using
            End If
        Catch ex As Exception
            ' Any failure, such as a null Imagen or bytes that are not an image, leaves no image
            ' and shows no message.
            ImagEmp = Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists FTPMInstal rows, filtered to one station when CodEsta_F is non-empty. "(1=1)" lets the
    ''' optional "AND" clause be appended without changing the start of the WHERE clause.
    ''' </summary>
    Public Function MostrarInstal(ByVal CodEsta_F As String) As DataTable
        Dim Cadena As String = ""
        If Not CodEsta_F = "" Then
            Cadena = "AND Estacion=@Estacion "
        End If
        Try
            Conexion()
            cmd = New SqlClient.SqlCommand("USE FTPMALL
                                  SELECT * FROM FTPMInstal WHERE (1=1) " & Cadena)

            cmd.Connection = cnn
            If Not Cadena = "" Then
                cmd.Parameters.AddWithValue("@Estacion", CodEsta_F)
            End If
            If cmd.ExecuteNonQuery Then
                Using dt As New DataTable()
                    Using sda As New SqlClient.SqlDataAdapter(cmd)
                        sda.Fill(dt)
                        Return dt
                    End Using
                End Using
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Mostrar estaciones", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Chooses the working connection from the first active FTPMALL row of the file. It builds and
    ''' tests the string, requires the FTPMALL database on that server, and publishes the result to
    ''' ConxSQL and the settings; Nothing means no usable connection. On success it also caches
    ''' version, serial and branch values read from SACONF.
    ''' </summary>
    Public Function CadConexDLL() As String
        Dim Cadena_F As String = ""
        Try
            If System.IO.File.Exists(Dir_ConexApp) Then
                Dim CadActiva As DataTable = MostrarConexEstatus1()
                ' No active row means no connection, and ConxSQL is still overwritten below.
                If CadActiva.Rows.Count = 0 Then
                    Cadena_F = Nothing
                Else
                    Dim desIstan As String = CadActiva.Rows(0).Item("DesIstan").ToString
                    Dim desBD As String = CadActiva.Rows(0).Item("DesBD").ToString
                    Dim desUser As String = CadActiva.Rows(0).Item("Usuario").ToString
                    Dim desPass As String = CadActiva.Rows(0).Item("Pass").ToString
                    Dim desEmp As String = CadActiva.Rows(0).Item("Descrip").ToString
                    Dim desPais As String = CadActiva.Rows(0).Item("Pais").ToString
                    My.Settings.EmpAct = desEmp
                    My.Settings.PaisAct = desPais
                    PaisAct = desPais
                    My.Settings.Save()
                    Cadena_F = "Data Source=" & desIstan & "; initial catalog = " & desBD & "; user id =" & desUser & "; password =" & desPass
                    Dim cnnTest As New SqlClient.SqlConnection
                    cnnTest.ConnectionString = Cadena_F
                    ' If this open fails, control jumps to the catch, so ConxSQL and the saved
                    ' setting keep their previous values.
                    cnnTest.Open()
                    CNX_Report1 = "Provider= Sqlncli11.1;" & Cadena_F
                    CNX_Report2 = desIstan & ";" & desBD & ";" & desUser & ";" & desPass & ";Yes"

                    Dim qBD As String = "USE MASTER
                                     SELECT NAME FROM sysdatabases WHERE (name = 'FTPMALL')"
                    Dim cmd As New SqlClient.SqlCommand(qBD, cnnTest)
                    Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    ' A server that answers but has no FTPMALL database counts as unusable, and
                    ' Nothing is published.
                    If Not dr.Read() Then
                        Cadena_F = Nothing
                    End If
                    cnnTest.Close()

                End If
            Else
                Cadena_F = Nothing
            End If
            ' ConxSQL is assigned before MostrarSaconf runs, because MostrarSaconf connects with
            ' ConxSQL.
            ConxSQL = Cadena_F
            My.Settings.ConxSQL = Cadena_F
            My.Settings.Save()
            'Actualizaciones Settings SAINT
            If Not Cadena_F = "" Then
                Dim saa As DataTable = Conex.MostrarSaconf
                ' Reads only the first SACONF row; an empty SACONF makes this throw, and the catch
                ' returns Nothing even though ConxSQL is already set.
                My.Settings.VerSaint = saa.Rows(0).Item("IdVersion").ToString
                My.Settings.LicenSaintClient = saa.Rows(0).Item("NroSerial").ToString
                My.Settings.CodSucu = saa.Rows(0).Item("CodSucu").ToString
                My.Settings.Save()
            End If
            Return Cadena_F
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error Actualizando Cadena Conex.dll", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

End Module
