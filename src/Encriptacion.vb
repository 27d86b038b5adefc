Imports System.Text
Imports System.Security.Cryptography


Module Encriptacion
    ''' <summary>
    ''' Método para Encriptar Cadenas en Base64
    ''' </summary>
    Public Function Encriptar(ByVal Input As String) As String
        ' Desencriptar repeats this key and IV; values only round-trip while both copies match.
        Dim IV() As Byte = ASCIIEncoding.ASCII.GetBytes("<ENC_IV>")
        Dim Key() As Byte = Convert.FromBase64String("iXDDGY+WbVcGrslKv4JPP07S2DZHCZ/n")
        ' UTF-8 keeps any character; a null Input throws, as nothing here is caught.
        Dim PlainData() As Byte = UTF8Encoding.UTF8.GetBytes(Input)

        Dim TripleDes As New TripleDESCryptoServiceProvider()
        TripleDes.Key = Key
        TripleDes.IV = IV

        Dim trans As ICryptoTransform = TripleDes.CreateEncryptor()
        ' Default CBC mode with PKCS7 padding fills whole 8-byte blocks: 5 input bytes give 8
        ' ciphertext bytes, and empty input gives one padding block.
        Dim ciphertext() As Byte = trans.TransformFinalBlock(PlainData, 0, PlainData.Length)

        ' 8 ciphertext bytes become 12 Base64 characters.
        Return Convert.ToBase64String(ciphertext)
    End Function

    ''' <summary>
    ''' Método para Desencriptar Cadenas de Base64
    ''' </summary>
    Public Function Desencriptar(Input As String) As String
        Try

            Dim IV() As Byte = ASCIIEncoding.ASCII.GetBytes("<ENC_IV>")
            Dim Key() As Byte = Convert.FromBase64String("iXDDGY+WbVcGrslKv4JPP07S2DZHCZ/n")

            ' Bad Base64, a mismatched key or broken padding all throw inside this Try and return
            ' Nothing, so callers cannot tell them apart.
            Dim CipherData() As Byte = Convert.FromBase64String(Input)


            Dim TripleDes As New TripleDESCryptoServiceProvider()
            TripleDes.Key = Key
            TripleDes.IV = IV

            Dim trans As ICryptoTransform = TripleDes.CreateDecryptor()
            Dim PlainData() As Byte = trans.TransformFinalBlock(CipherData, 0, CipherData.Length)

            Dim Result As String = UTF8Encoding.UTF8.GetString(PlainData)

            Return Result
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Funcion para Encodear valores a Base64
    ''' </summary>
    Public Function EncTo64(ByVal Input As String) As String
        Try
            ' Plain encoding with no key; ASCII turns non-ASCII characters into '?', and null
            ' Input returns Nothing.
            Return Convert.ToBase64String(ASCIIEncoding.ASCII.GetBytes(Input))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Función para decodear valores de Base64
    ''' </summary>
    Public Function DesTo64(ByVal Input As String) As String
        Try
            Dim valueBytes = System.Convert.FromBase64String(Input)
            ' Bytes above 127 decode to '?', so only ASCII text round-trips.
            Return ASCIIEncoding.ASCII.GetString(valueBytes)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Module
