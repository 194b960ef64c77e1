' Produces a configured SOAP client for the transport document service and exposes its send
' operation as a call that takes and returns JSON strings. CreateObject chooses the endpoint and
' certificate by mode, then loads and expiry-checks the client and public key certificates. It
' then sets HTTPS with a client certificate, the header inspector and a five-minute timeout.
' MyEnvioDocumentoTransporte is then called on the returned instance.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports Newtonsoft.Json

Namespace WebServices
Public Class AT_DocumentosTransporte
    Inherits wsAT_DocumentosTransporte.documentosTransporteClient

    ''' <summary>
    ''' Private constructors leave CreateObject as the only way to obtain a configured instance.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Private Sub New(binding As Channels.Binding, endpoint As EndpointAddress)
        MyBase.New(binding, endpoint)
    End Sub

    Public Shared Function CreateObject(ModoTest As Boolean, UserName As String, Password As String, CertificatePassword As String) As AT_DocumentosTransporte
        Const CertificadoTeste As String = "SaftPtCertificateTest.pfx"
        Const CertificadoProducao As String = "SaftPtCertificateReal.pfx"
        Const PublicKeyTeste As String = "SaftPtPublicKey.cer"

        Dim WSUrl As String = ""
        Dim Ficheiro_Certificado As String = ""

        Dim ClientCertificate As New X509Certificate2()

        ' The ports are 701 for test and 401 for production. In test mode the CertificatePassword
        ' argument is ignored and overwritten.
        If ModoTest Then
            'URL WS AT Teste
            WSUrl = "https://" & My.Settings.ATHost & ":701/sgdtws/documentosTransporte"

            'Certificado Pessoa coletiva Teste
            Ficheiro_Certificado = CertificadoTeste

            'Password deste certificado de teste
            CertificatePassword = "YOUR_TEST_CERTIFICATE_PASSWORD"
        Else
            'URL WS AT Producao
            WSUrl = "https://" & My.Settings.ATHost & ":401/sgdtws/documentosTransporte"

            'Certificado Pessoa coletiva Producao  
            Ficheiro_Certificado = CertificadoProducao

        End If

        ' File names are relative, so they resolve against the process working directory. A
        ' missing file stops creation with an exception.
        If File.Exists(Ficheiro_Certificado) Then
            ClientCertificate = New X509Certificate2(Ficheiro_Certificado, CertificatePassword, X509KeyStorageFlags.DefaultKeySet)
        Else
            Throw New Exception(String.Format("Cannot find the certificate file {0}", Ficheiro_Certificado))
        End If

        ' Also writes an .xml record next to the certificate file, and may show a dialog or throw.
        Certificate.CheckExpirationDate(ClientCertificate.NotAfter, Ficheiro_Certificado, "certificate")

        'Certificado Chave Pública AT 
        Dim PublicKeyCertificate = New X509Certificate2()

        If File.Exists(PublicKeyTeste) Then
            PublicKeyCertificate = New X509Certificate2(PublicKeyTeste, "", X509KeyStorageFlags.DefaultKeySet)
        Else
            Throw New Exception(String.Format("Cannot find the public key file {0}", PublicKeyTeste))
        End If

        Certificate.CheckExpirationDate(PublicKeyCertificate.NotAfter, PublicKeyTeste, "public key")

        Dim BasicBinding As New BasicHttpBinding
        BasicBinding.MessageEncoding = WSMessageEncoding.Text
        BasicBinding.TextEncoding = System.Text.Encoding.UTF8
        BasicBinding.Security.Mode = BasicHttpSecurityMode.Transport
        BasicBinding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Certificate


        Dim EndPoint As New EndpointAddress(WSUrl)

        Dim service As AT_DocumentosTransporte = Nothing
        service = New AT_DocumentosTransporte(BasicBinding, EndPoint)

        service.ClientCredentials.ClientCertificate.Certificate = ClientCertificate

        Dim debug As Boolean = False
        ' Each outgoing request loses its existing headers except the action and gets this
        ' security header inserted in front.
        Dim headers As New ClientInspector(New SecurityHeader(UserName, Password, PublicKeyCertificate))
        Dim inspector As New InspectorBehavior(headers, debug)
        service.ChannelFactory.Endpoint.Behaviors.Add(inspector)

        ' Each call may run for up to five minutes before timing out.
        service.InnerChannel.OperationTimeout = New TimeSpan(0, 5, 0)

        Return service
    End Function

    Public Function MyEnvioDocumentoTransporte(paramJSON As String) As String

        ' This TLS setting is global to the process, not to this client.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls13


        ' The JSON is mapped straight onto the generated StockMovement type, so its property names
        ' and nesting must follow that class. Unlike the series call, no dates are adjusted here.
        Dim par As wsAT_DocumentosTransporte.StockMovement = JsonConvert.DeserializeObject(Of wsAT_DocumentosTransporte.StockMovement)(paramJSON)


        Dim ret As String = JsonConvert.SerializeObject(Me.envioDocumentoTransporte(par))

        Return ret

    End Function

End Class
End Namespace
