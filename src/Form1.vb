''' <summary>
''' Formulario de inicio: toma la conexión activa, actualiza la instalación si la versión guardada
''' es anterior y abre la ventana principal; al cerrarse esta, termina.
''' </summary>
Public Class Form1

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        With My.Application.Info.Version
            IdVersion = .Major & "." & .Minor & "." & .Build
        End With
        Me.Refresh()

        If Conex.CadConexDLL() = "" Then
            ' Sin conexión guardada se pide una; si al cerrar Form2 sigue sin haberla, termina.
            Form2.ShowDialog()
            Form2.Close()
            If ConxSQL = "" Then
                Me.Close()
                Exit Sub
            End If
        End If

        Dim Param As DataTable = Conex.MostrarParamInstal()
        ActVersion = CInt(Param.Rows(0).Item("IdVersion"))
        If ActVersion < CInt(Replace(IdVersion, ".", "")) Then
            Instalacion.Programar(ProgressBar1, Label1, Panel1)
        End If

        Me.Hide()
        Form5.ShowDialog()
        Me.Close()
    End Sub

End Class
