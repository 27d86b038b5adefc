''' <summary>
''' Holds the mail account and server settings as plain string properties.
''' </summary>
Class DatosEmail

    Property Password As String
    Property Host As String
    Property Puerto As String
    Property Email As String
    Property Titulo As String

End Class
