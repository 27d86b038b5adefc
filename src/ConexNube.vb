Imports MySql.Data.MySqlClient

''' <summary>
''' The maker's cloud database (MySQL), reached with the connection string in My.Settings.ConexNube.
''' Like cnn in Conex, cnnMysql is replaced on each ConexMysql call.
''' </summary>
Module ConexNube

    Public cnnMysql As MySqlConnection = New MySqlConnection
    Public CmdMysql As MySqlCommand = New MySqlCommand
    ''' <summary>1 when the last ConexMysql opened the connection, 0 when it failed.</summary>
    Public Conectado1 As Integer

    ''' <summary>
    ''' Opens cnnMysql. Shows no message: the callers check Conectado1 or show their own error.
    ''' </summary>
    Public Function ConexMysql() As Boolean
        Try
            If cnnMysql IsNot Nothing AndAlso cnnMysql.State = ConnectionState.Open Then
                cnnMysql.Close()
            End If
            cnnMysql = New MySqlConnection(My.Settings.ConexNube)
            cnnMysql.Open()
            Conectado1 = 1
            Return True
        Catch ex As Exception
            Conectado1 = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads Nombre_Campo from this product's row (serial and licence of the settings). Returns ""
    ''' when there is no row.
    ''' </summary>
    Public Function VerCampoProdNube(ByVal Nombre_Campo As String) As String
        Dim contenido As String = ""
        Try
            ConexMysql()
            CmdMysql = New MySqlCommand("SELECT * FROM DMXREGPROD WHERE SeriProd=@Serial AND LicenSaint=@Licen", cnnMysql)
            CmdMysql.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))
            CmdMysql.Parameters.AddWithValue("@Licen", If(My.Settings.LicenSaintClient, ""))
            Using dr As MySqlDataReader = CmdMysql.ExecuteReader
                If dr.Read Then
                    contenido = dr(Nombre_Campo).ToString
                End If
            End Using
            Return contenido
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar campo de producto en la nube", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        Finally
            If cnnMysql.State = ConnectionState.Open Then
                cnnMysql.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' True when the cloud server named in My.Settings.ConexNube accepts a TCP connection within
    ''' three seconds.
    ''' </summary>
    Public Function ConexionInternet() As Boolean
        Try
            Dim datos As New MySqlConnectionStringBuilder(My.Settings.ConexNube)
            Using cliente As New Net.Sockets.TcpClient
                Dim intento = cliente.ConnectAsync(datos.Server, CInt(datos.Port))
                Return intento.Wait(3000) AndAlso cliente.Connected
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the cloud's current date as the last validation of this product's row.
    ''' </summary>
    Public Sub UpdateUltValidac()
        ConexMysql()
        Try
            CmdMysql = New MySqlCommand("UPDATE DMXREGPROD SET FechaUltValidac=NOW() WHERE SeriProd=@Serial AND LicenSaint=@Licen", cnnMysql)
            CmdMysql.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))
            CmdMysql.Parameters.AddWithValue("@Licen", If(My.Settings.LicenSaintClient, ""))
            CmdMysql.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al actualizar ultima validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnnMysql.State = ConnectionState.Open Then
                cnnMysql.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the company of SACONF to the cloud, keyed by its licence (NroSerial): a repeat
    ''' updates the row.
    ''' </summary>
    Public Sub InsertarClienteNube()
        Dim Pais As String = "", Estado As String = "", Ciudad As String = "", Municipio As String = ""
        Dim Regiones As DataTable = MostrarRegionesSaconf()
        If Regiones IsNot Nothing AndAlso Regiones.Rows.Count > 0 Then
            Pais = Regiones.Rows(0).Item("Pais").ToString
            Estado = Regiones.Rows(0).Item("Estado").ToString
            Ciudad = Regiones.Rows(0).Item("Ciudad").ToString
            Municipio = Regiones.Rows(0).Item("Municipio").ToString
        End If
        Dim Licen As String = If(VerCampoSaconf("NroSerial"), "")
        Dim Descrip As String = If(VerCampoSaconf("Descrip"), "")
        Dim Rif As String = If(VerCampoSaconf("RIF"), "")
        Dim Direc1 As String = If(VerCampoSaconf("Direc1"), "")
        Dim Telef As String = If(VerCampoSaconf("Telef"), "")
        Dim Email As String = If(VerCampoSaconf("Email"), "")

        ConexMysql()
        Try
            CmdMysql = New MySqlCommand("INSERT INTO DMXCLIENTENUBE (LicenSaint,Descrip,RIF,Direc1,Telef,Email,Pais,Estado,Ciudad,Municipio,FechaReg)
                      VALUES (@Licen,@Descrip,@Rif,@Direc1,@Telef,@Email,@Pais,@Estado,@Ciudad,@Municipio,NOW())
                      ON DUPLICATE KEY UPDATE Descrip=@Descrip, RIF=@Rif, Direc1=@Direc1, Telef=@Telef, Email=@Email,
                      Pais=@Pais, Estado=@Estado, Ciudad=@Ciudad, Municipio=@Municipio, FechaReg=NOW()", cnnMysql)
            CmdMysql.Parameters.AddWithValue("@Licen", Licen)
            CmdMysql.Parameters.AddWithValue("@Descrip", Descrip)
            CmdMysql.Parameters.AddWithValue("@Rif", Rif)
            CmdMysql.Parameters.AddWithValue("@Direc1", Direc1)
            CmdMysql.Parameters.AddWithValue("@Telef", Telef)
            CmdMysql.Parameters.AddWithValue("@Email", Email)
            CmdMysql.Parameters.AddWithValue("@Pais", Pais)
            CmdMysql.Parameters.AddWithValue("@Estado", Estado)
            CmdMysql.Parameters.AddWithValue("@Ciudad", Ciudad)
            CmdMysql.Parameters.AddWithValue("@Municipio", Municipio)
            CmdMysql.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al registrar cliente en la nube", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnnMysql.State = ConnectionState.Open Then
                cnnMysql.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes this station's registration (licence, serial, station, IP, version) to the cloud; a
    ''' repeat of the same licence, serial and station updates it.
    ''' </summary>
    Public Sub InsertarRegConexNube()
        Dim IP As String = If(MiIp(), "")
        Dim Licen As String = If(VerCampoSaconf("NroSerial"), "")
        ConexMysql()
        Try
            CmdMysql = New MySqlCommand("INSERT INTO DMXREGCONEXNUBE (LicenSaint,SeriProd,Estacion,IP,IdVersion,FechaReg)
                      VALUES (@Licen,@Serial,@Estacion,@IP,@Version,NOW())
                      ON DUPLICATE KEY UPDATE IP=@IP, IdVersion=@Version, FechaReg=NOW()", cnnMysql)
            CmdMysql.Parameters.AddWithValue("@Licen", Licen)
            CmdMysql.Parameters.AddWithValue("@Serial", If(My.Settings.Serial, ""))
            CmdMysql.Parameters.AddWithValue("@Estacion", If(Conex.Estacion, ""))
            CmdMysql.Parameters.AddWithValue("@IP", IP)
            CmdMysql.Parameters.AddWithValue("@Version", If(Conex.IdVersion, ""))
            CmdMysql.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al registrar conexión en la nube", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnnMysql.State = ConnectionState.Open Then
                cnnMysql.Close()
            End If
        End Try
    End Sub

End Module
