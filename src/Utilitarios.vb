Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Utilitarios
    ''' <summary>
    ''' Cadenas de conexión para reportes; CadConexDLL las asigna con la conexión activa.
    ''' </summary>
    Public CNX_Report1 As String
    Public CNX_Report2 As String

    ''' <summary>
    ''' Mantiene la cultura actual pero con el punto como separador decimal y la coma como
    ''' separador de miles.
    ''' </summary>
    Public Sub Configuracion_Regional_Personalizado()
        Dim Cultura As CultureInfo = CType(Application.CurrentCulture.Clone(), CultureInfo)
        Cultura.NumberFormat.NumberDecimalSeparator = "."
        Cultura.NumberFormat.NumberGroupSeparator = ","
        Application.CurrentCulture = Cultura
        Thread.CurrentThread.CurrentCulture = Cultura
    End Sub

    ''' <summary>
    ''' "Activo" mientras el formulario está abierto, "Inactivo" si no.
    ''' </summary>
    Public Function FormActivo(ByVal Formulario As Form) As String
        For Each Abierto As Form In Application.OpenForms
            If Abierto Is Formulario Then Return "Activo"
        Next
        Return "Inactivo"
    End Function

    ''' <summary>
    ''' Primera dirección IPv4 de este equipo, o "" si no tiene ninguna.
    ''' </summary>
    Public Function MiIp() As String
        Try
            For Each Direccion As IPAddress In Dns.GetHostEntry(Dns.GetHostName()).AddressList
                If Direccion.AddressFamily = AddressFamily.InterNetwork Then Return Direccion.ToString
            Next
            Return ""
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error al consultar IP", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function
End Module
