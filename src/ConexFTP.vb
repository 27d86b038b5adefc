' Keeps the FTP connection settings in a single-row SQL Server table and checks them against the
' server. CrearTablaFTP has to run first so that FTPMConf exists. InsertarConf_FTP then upserts
' row 1, and MostrarFTPMConf reads the table back. The database routines run commands on the
' shared cnn connection after Conex.Conexion, close it in Finally and report errors in a message
' box rather than throwing. ConectarFTP does not touch the database and returns True only when the
' folder appears in the server's root listing.
Imports System.Data.SqlClient
Imports System.Net
Imports System.IO

Module ConexFTP
    ''' <summary>
    ''' These are module-wide settings. ConectarFTP declares its own local CarpetaFTP, which hides
    ''' this field inside its loop.
    ''' </summary>
    Public ServerFTP, UserFTP, PassFTP, CarpetaFTP As String
    Public Sub CrearTablaFTP()
        'Creando tabla de configuración si no existe
        Conex.Conexion()
        ' Because of IF OBJECT_ID ... IS NULL, a repeated installation keeps an existing table and
        ' its rows.
        Dim Tabla_Config As String = "IF OBJECT_ID (N'dbo.FTPMConf', N'U') IS NULL
    BEGIN
        CREATE TABLE FTPMConf(
            CodConf INT IDENTITY (1, 1) PRIMARY KEY NOT NULL,
            CodLocal VARCHAR(40),
            FtpServ VARCHAR(60),
            FtpUser VARCHAR(60),
            FtpPass VARCHAR(60),
            FtpCarp VARCHAR(80),
            CorrelVentas VARCHAR(40))
    END;"
        Dim CrearTbConf_Command As New SqlCommand(Tabla_Config, cnn)
        Try
            CrearTbConf_Command.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Crear Tabla de configuración",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    Public Sub InsertarConf_FTP(ByRef FtpServ_F As String, FtpUser_F As String, FtpPass_F As String,
                                FtpCarp_F As String)
        Conex.Conexion()
        ' The MERGE keeps one configuration row with CodConf = 1. The first call inserts it, and
        ' later calls overwrite only its four FTP columns, leaving CodLocal and CorrelVentas as
        ' they are. IDENTITY_INSERT must be ON so the INSERT branch can write the explicit value 1
        ' into the identity column.
        Dim Insert_Config As String = "SET IDENTITY_INSERT FTPMConf ON
MERGE FTPMConf A
    USING (SELECT '1' AS CodConf) AS B ON B.CodConf = A.CodConf
        WHEN MATCHED THEN
            UPDATE SET 
                FtpServ= @FtpServ,
                FtpUser= @FtpUser, 
                FtpPass= @FtpPass,
                FtpCarp= @FtpCarp
        WHEN NOT MATCHED THEN
            INSERT (CodConf,FtpServ,FtpUser,FtpPass,FtpCarp) VALUES (1,
                         @FtpServ,
                         @FtpUser, 
                         @FtpPass,
                         @FtpCarp);
SET IDENTITY_INSERT FTPMConf OFF"
        Dim InsertarConf_Command As New SqlCommand(Insert_Config, cnn)
        ' Arguments that are Nothing are stored as empty strings rather than NULL.
        InsertarConf_Command.Parameters.AddWithValue("@FtpServ", If(FtpServ_F, ""))
        InsertarConf_Command.Parameters.AddWithValue("@FtpUser", If(FtpUser_F, ""))
        ' The password is stored in encrypted form; a password that is Nothing is encrypted as "".
        InsertarConf_Command.Parameters.AddWithValue("@FtpPass", If(Encriptacion.Encriptar(If(FtpPass_F, "")), ""))
        InsertarConf_Command.Parameters.AddWithValue("@FtpCarp", If(FtpCarp_F, ""))
        Try
            InsertarConf_Command.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al insertar configuración FTP",
           MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try

    End Sub

    Public Function MostrarFTPMConf() As DataTable
        Try
            Conex.Conexion()
            cmd = New SqlCommand("SELECT * FROM FTPMConf")
            cmd.Connection = cnn
            ' For a SELECT, ExecuteNonQuery returns -1, so this test passes and Fill runs. An
            ' empty table comes back with zero rows, not Nothing.
            If (cmd.ExecuteNonQuery() <> 0) Then
                Using table As New DataTable()
                    Using oAdaptador As SqlDataAdapter = New SqlDataAdapter(cmd)
                        oAdaptador.Fill(table) ' muestra la tabla actual
                        ' Returning inside Try still runs Finally, so cnn is closed before the
                        ' caller receives the table.
                        Return table
                    End Using
                End Using
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al mostrar FTPMConf",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Function

    Public Function ConectarFTP(Server_FTP As String, User_FTP As String,
                                Pass_FTP As String, Carpeta_FTP As String) As Boolean

        Try
            Dim Estatus As Integer = 0
            Dim Servidor_IP As String = Trim(Server_FTP.TrimEnd("/"))
            Dim Carpeta As String = Trim(Carpeta_FTP.TrimEnd("/"))
            Dim NombreCarpeta As String = Servidor_IP & "/" & Carpeta
            Dim Usuario As String = Trim(User_FTP)
            Dim Contraseña As String = Trim(Pass_FTP)

            Dim request_conf As FtpWebRequest = FtpWebRequest.Create(Servidor_IP)
            Dim request_carp As FtpWebRequest = FtpWebRequest.Create(NombreCarpeta)

            'Asignando Credenciales
            Dim credenciales As New NetworkCredential(Usuario, Contraseña)
            request_conf.Credentials = credenciales
            request_carp.Credentials = credenciales
            ' With KeepAlive off, the control connection closes after the request instead of
            ' staying open for reuse.
            request_conf.KeepAlive = False
            request_carp.KeepAlive = False

            request_conf.AuthenticationLevel = System.Net.Security.AuthenticationLevel.MutualAuthRequested
            request_carp.AuthenticationLevel = System.Net.Security.AuthenticationLevel.MutualAuthRequested
            request_conf.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            request_carp.Method = WebRequestMethods.Ftp.ListDirectoryDetails
            request_conf.Proxy = Nothing
            request_carp.Proxy = Nothing

            'Verificar la directorios conexion y carpeta
            Using response As FtpWebResponse = request_conf.GetResponse()
                Dim sr As StreamReader = New StreamReader(response.GetResponseStream())
                While Not sr.EndOfStream
                    ' Each detail line is split on single spaces, and its last token is taken as
                    ' the name, so "drwxr-xr-x 2 user group 4096 ventas" gives "ventas". A name
                    ' containing a space yields only its last word, and a nested Carpeta such as
                    ' "a/b" never matches.
                    Dim ln() As String = sr.ReadLine().Split(" ")
                    Dim CarpetaFTP As String = ln(ln.GetUpperBound(0))
                    ' The comparison is case-sensitive, which is why the error text asks the user
                    ' to check letter case.
                    If (CarpetaFTP <> "." And CarpetaFTP <> ".." AndAlso CarpetaFTP = Carpeta) Then
                        Estatus = 1
                        Exit While

                    End If
                End While
            End Using

            If Estatus = 1 Then

                Return True
            Else
                ' A missing folder is thrown so that it ends in the same message box and False
                ' result as a failed connection.
                Throw New ArgumentException("Carpeta no existente en esta conexión" & vbNewLine &
                                            "Verifique el nombre cuidando mayúsculas y minúsculas")
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error de conexión",
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False

        End Try

    End Function
End Module
