' Builds a WS-Security header whose UsernameToken carries the user name, plus a password and
' creation timestamp encrypted with a fresh random 16-byte key. The nonce is that key encrypted
' with the certificate's RSA public key. On serialization OnWriteHeaderContents passes the writer
' to WriteHeader, which makes the key, encrypts both values through EncryptString with one shared
' encryptor, and writes the token as raw XML. Every write makes a new key.
Imports System.ServiceModel.Channels
Imports System.Xml
Imports System.Security.Cryptography

Namespace WebServices
Public Class SecurityHeader
    Inherits MessageHeader

    Public Property UserName As String
    Public Property Password As String
    Public Property Certificate As Security.Cryptography.X509Certificates.X509Certificate2

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Security"
        End Get
    End Property

    Public Overrides ReadOnly Property [Namespace] As String
        Get
            Return "http://schemas.xmlsoap.org/ws/2002/12/secext"
        End Get
    End Property

    ''' <summary>
    ''' Returning False lets receivers that do not process this header still accept the message.
    ''' </summary>
    Public Overrides ReadOnly Property MustUnderstand As Boolean
        Get
            Return False
        End Get
    End Property

    Public Sub New(userName As String, password As String, certificate As Security.Cryptography.X509Certificates.X509Certificate2)
        Me.UserName = userName
        Me.Password = password
        Me.Certificate = certificate
    End Sub

    Protected Overrides Sub OnWriteHeaderContents(writer As XmlDictionaryWriter, messageVersion As MessageVersion)
        WriteHeader(writer)
    End Sub

    Private Sub WriteHeader(writer As XmlDictionaryWriter)

        Dim RandomSeed As RandomNumberGenerator = RandomNumberGenerator.Create()
        ' An upper bound of 15 gives 16 bytes; these same bytes also become the Nonce once
        ' RSA-encrypted.
        Dim SymmetricKey(15) As Byte
        RandomSeed.GetBytes(SymmetricKey)

        Dim aes As SymmetricAlgorithm = SymmetricAlgorithm.Create()
        aes.Key = SymmetricKey
        aes.IV = SymmetricKey
        aes.Mode = CipherMode.ECB
        Dim encryptor As ICryptoTransform = aes.CreateEncryptor(aes.Key, aes.IV)

        ' ENCRYPT Password 
        Dim NEnc As String = EncryptString(Me.Password, encryptor)

        ' ENCRYPT Created 
        Dim NDT As String = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ") ' eg 1971-01-01T01:01:01.001Z --> AT specs
        Dim CEnc As String = EncryptString(NDT, encryptor)

        ' ENCRYPT nonce 
        Dim rsaProv As New RSACryptoServiceProvider()
        rsaProv.FromXmlString(Me.Certificate.PublicKey.Key.ToXmlString(False))
        ' False selects PKCS#1 v1.5 padding instead of OAEP; the ciphertext is then
        ' Base64-encoded.
        Dim EncryptedMessageNonce As String = Convert.ToBase64String(rsaProv.Encrypt(SymmetricKey, False))

        Dim securityHeader As String = String.Format("<UsernameToken><Username>{0}</Username><Nonce>{1}</Nonce><Password>{2}</Password><Created>{3}</Created></UsernameToken>",
        Me.UserName, EncryptedMessageNonce, NEnc, CEnc)

        writer.WriteRaw(securityHeader)
    End Sub

    Private Function EncryptString(text As String, encryptor As ICryptoTransform) As String
        Using ms As New IO.MemoryStream()
            Using cs As New CryptoStream(ms, encryptor, CryptoStreamMode.Write)
                Using sw As New IO.StreamWriter(cs)
                    sw.Write(text)
                End Using
                ' Ending the StreamWriter's Using also closes the CryptoStream, which flushes the
                ' final padded block into ms, so ms is read only after that; ToArray still works
                ' on a closed MemoryStream.
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        End Using
    End Function

End Class
End Namespace
