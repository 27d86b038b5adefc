Imports System.IO
Imports System.Reflection
Imports MySql.Data.MySqlClient

''' <summary>
''' Lo que las pruebas comparten: una carpeta de trabajo nueva por prueba (el programa escribe
''' "C:\SOLDANEX\..." relativo a ella), los mensajes que el programa muestra, cerrados y anotados,
''' y consultas directas a MariaDB para comprobar lo que quedó guardado.
''' </summary>
Module Apoyo
    ''' <summary>Las instancias por defecto del programa (Form1, Form2...) del hilo actual.</summary>
    Public ReadOnly Property Formas As FTPMall.My.MyProject.MyForms
        Get
            Return FTPMall.My.MyProject.Forms
        End Get
    End Property
    Public Servidor As String = "127.0.0.1"
    Public Const Empresa As String = "EMPRESA"
    Public Const UsuarioSQL As String = "sa"
    Public Const ClaveSQL As String = "Clave.Sa1"

    ''' <summary>Títulos y textos de los mensajes cerrados, "título: texto".</summary>
    Public Mensajes As New List(Of String)
    Private WithEvents Reloj As Timer
    ''' <summary>Se llama con cada formulario abierto que no sea un mensaje, en cada tic.</summary>
    Public AlAbrir As Action(Of Form)
    Private Pendientes As New HashSet(Of Form)

    ''' <summary>
    ''' Deja el programa como recién instalado en esta máquina: carpeta de trabajo vacía, ajustes
    ''' por defecto, versión 1.0.0, sin base FTPMALL ni tablas propias en EMPRESA.
    ''' </summary>
    Public Sub Empezar()
        Dim Carpeta As String = Path.Combine(Path.GetTempPath(), "ftpmall-prueba-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Directory.SetCurrentDirectory(Carpeta)
        ' Sin ajustes de usuario guardados, como en una instalación nueva.
        Dim Ajustes As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "FTPMall")
        If Directory.Exists(Ajustes) Then Directory.Delete(Ajustes, True)
        FTPMall.My.MySettings.Default.Reload()
        Conex.ConxSQL = ""
        Conex.IdVersion = "1.0.0"
        Mensajes.Clear()
        AlAbrir = Nothing
        EjecutarMaria("DROP DATABASE IF EXISTS FTPMALL")
        For Each Objeto In {"VIEW VW_ADM_VentasXHoras_SOLDANEX_FTP", "VIEW VW_ADM_VentasXDias_SOLDANEX_FTP",
                            "VIEW VW_ADM_TotalArticulos_SOLDANEX_FTP", "TABLE DMXPARAM", "TABLE FTPMConf", "TABLE FTPMVentas"}
            EjecutarMaria("DROP " & Objeto.Replace(" ", " IF EXISTS EMPRESA."))
        Next
        EjecutarMaria("DELETE FROM nube.DMXCLIENTENUBE")
        EjecutarMaria("DELETE FROM nube.DMXREGCONEXNUBE")
        Reloj = New Timer With {.Interval = 150}
        Reloj.Start()
    End Sub

    ''' <summary>Cadena de conexión tal como la arma Form2.</summary>
    Public Function CadenaSQL() As String
        Return "Data Source=" & Servidor & "; initial catalog = " & Empresa & "; user id =" & UsuarioSQL & "; password =" & ClaveSQL
    End Function

    ''' <summary>Llena Form2 como lo haría el usuario y pulsa Aceptar.</summary>
    Public Sub InstalarDesdeForm2(Optional Nombre As String = "Tienda Centro", Optional Usuario As String = UsuarioSQL, Optional Clave As String = ClaveSQL)
        Dim F2 As Form2 = Formas.Form2
        Dialogo(F2, Sub()
                        F2.TextBox1.Text = Servidor
                        F2.TextBox2.Text = Empresa
                        F2.TextBox3.Text = Usuario
                        F2.TextBox4.Text = Clave
                        F2.TextBox5.Text = Nombre
                        F2.ComboBox1.Text = "Venezuela"
                        F2.Button1.PerformClick()
                    End Sub)
    End Sub

    ''' <summary>
    ''' Abre el formulario como diálogo y corre la acción cuando ya está en pantalla; lo que la
    ''' acción lance (una aserción fallida) se relanza aquí.
    ''' </summary>
    Public Sub Dialogo(Formulario As Form, Accion As Action)
        Dim Falla As Exception = Nothing
        AlAbrir = Sub(f)
                      If f Is Formulario AndAlso f.Tag Is Nothing Then
                          f.Tag = "hecho"
                          Try
                              Accion()
                          Catch ex As Exception
                              Falla = ex
                          End Try
                          If f.Visible Then f.Close()
                      End If
                  End Sub
        Formulario.ShowDialog()
        Formulario.Close()
        AlAbrir = Nothing
        If Falla IsNot Nothing Then Throw Falla
    End Sub

    Private Sub Reloj_Tick(sender As Object, e As EventArgs) Handles Reloj.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If f.GetType.Name = "MessageBoxForm" Then
                Dim Texto = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Mensajes.Add(f.Text & ": " & CStr(Texto?.GetValue(f)))
                f.Close()
            ElseIf AlAbrir IsNot Nothing AndAlso f.Visible AndAlso Not Pendientes.Contains(f) Then
                ' Fuera del tic: Mono no vuelve a disparar un reloj mientras corre su Tick, y la
                ' acción puede abrir otros mensajes.
                Dim Accion = AlAbrir
                Pendientes.Add(f)
                f.BeginInvoke(Sub()
                                  Accion(f)
                                  Pendientes.Remove(f)
                              End Sub)
            End If
        Next
    End Sub

    Public Function Conectar() As MySqlConnection
        Dim c As New MySqlConnection("server=127.0.0.1;port=3306;user id=sa;password=Clave.Sa1;SslMode=None")
        c.Open()
        Return c
    End Function

    Public Sub EjecutarMaria(Sql As String)
        Using c = Conectar(), cmd As New MySqlCommand(Sql, c)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Consultar(Sql As String) As DataTable
        Using c = Conectar(), ada As New MySqlDataAdapter(Sql, c)
            Dim t As New DataTable
            ada.Fill(t)
            Return t
        End Using
    End Function
End Module
