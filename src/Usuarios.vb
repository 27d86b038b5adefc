Imports System.Data.SqlClient

Module Usuarios
    ''' <summary>
    ''' Nivel del usuario que pasó por Form28 y "1" si su clave coincidió, "0" si no.
    ''' </summary>
    Public CodNivl As String = ""
    Public Autorizado As String = "0"

    ''' <summary>
    ''' Crea la tabla de usuarios en FTPMALL si no existe y deja en ella al usuario SOLDANEX con
    ''' nivel "1" y la clave del ajuste ClaveSOLDANEX, encriptada.
    ''' </summary>
    Public Sub InsertarRegUserSOLDANEX()
        Conexion()
        Dim query As String = "USE FTPMALL
                 IF OBJECT_ID (N'dbo.FTPMUsuarios', N'U') IS NULL
                 CREATE TABLE FTPMUsuarios(
                 Usuario VARCHAR(20) PRIMARY KEY NOT NULL,
                 Clave VARCHAR(100),
                 Nivel VARCHAR(2));
                 MERGE FTPMUsuarios
                 USING (SELECT @Usuario AS Usuario) AS SRC ON SRC.Usuario = FTPMUsuarios.Usuario
                 WHEN MATCHED THEN
                 UPDATE SET Clave = @Clave, Nivel = @Nivel
                 WHEN NOT MATCHED THEN
                 INSERT (Usuario,Clave,Nivel) VALUES (@Usuario,@Clave,@Nivel);"

        Dim comando As New SqlCommand(query, cnn)
        comando.Parameters.AddWithValue("@Usuario", "SOLDANEX")
        comando.Parameters.AddWithValue("@Clave", Encriptacion.Encriptar(If(My.Settings.ClaveSOLDANEX, "")))
        comando.Parameters.AddWithValue("@Nivel", "1")
        Try
            comando.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al Insertar Usuario", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Busca al usuario con esa clave: si está, CodNivl toma su nivel y Autorizado "1"; si no,
    ''' CodNivl queda vacío y Autorizado "0".
    ''' </summary>
    Public Sub Autorizar(ByVal Usuario_F As String, ByVal Clave_F As String)
        CodNivl = ""
        Autorizado = "0"
        Conexion()
        Dim query As String = "USE FTPMALL
                 SELECT Nivel FROM FTPMUsuarios WHERE Usuario=@Usuario AND Clave=@Clave"
        Dim comando As New SqlCommand(query, cnn)
        comando.Parameters.AddWithValue("@Usuario", If(Usuario_F, ""))
        comando.Parameters.AddWithValue("@Clave", Encriptacion.Encriptar(If(Clave_F, "")))
        Try
            Dim dr As SqlDataReader = comando.ExecuteReader
            If dr.Read Then
                CodNivl = dr.Item("Nivel").ToString
                Autorizado = "1"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar usuario", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        End Try
    End Sub
End Module
