' Builds a ready-to-call SOAP client for the series registration service and wraps its
' registration call in a JSON-in, JSON-out method. CreateObject is the only way to get an
' instance. It picks the endpoint and client certificate by mode and loads both certificates from
' the working directory. It runs the expiry check on each, then attaches transport security, the
' header inspector and a timeout before returning. MyRegistarSerie is then called on the returned
' client.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports Newtonsoft.Json

Namespace WebServices
Public Class AT_ComunicacionSeries
    Inherits wsAT_ComunicacionSeries.SeriesWSClient

    ''' <summary>
    ''' Shape the incoming JSON must follow; missing JSON properties keep their defaults, such as 0
    ''' for numInicialSeq.
    ''' </summary>
    Public Class MyRegistarSerieRequest
        Property serie As String
        Property tipoSerie As String
        Property classeDoc As String
        Property tipoDoc As String
        Property numInicialSeq As Integer
        Property dataInicioPrevUtiliz As Date
        Property numCertSWFatur As String
        Property meioProcessamento As String
    End Class

    ''' <summary>
    ''' Both constructors are private, so every instance goes through CreateObject and carries its
    ''' certificates and headers.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Private Sub New(binding As Binding, endpoint As EndpointAddress)
        MyBase.New(binding, endpoint)
    End Sub

    Public Shared Function CreateObject(ModoTest As Boolean, UserName As String, Password As String, CertificatePassword As String) As AT_ComunicacionSeries
        Const CertificadoTeste As String = "SaftPtCertificateTest.pfx"
        Const CertificadoProducao As String = "SaftPtCertificateReal.pfx"
        Const PublicKeyTeste As String = "SaftPtPublicKey.cer"

        Dim WSUrl As String = ""
        Dim Ficheiro_Certificado As String = ""

        Dim ClientCertificate As New X509Certificate2()

        ' Test and production differ in port (722 versus 422) and certificate file. In test mode a
        ' fixed password also replaces the CertificatePassword argument. The public key file is
        ' the same in both modes.
        If ModoTest Then
            WSUrl = "https://" & My.Settings.ATHost & ":722/SeriesWSService"
            Ficheiro_Certificado = CertificadoTeste
            CertificatePassword = "YOUR_TEST_CERTIFICATE_PASSWORD"
        Else
            WSUrl = "https://" & My.Settings.ATHost & ":422/SeriesWSService"
            Ficheiro_Certificado = CertificadoProducao
        End If

        If File.Exists(Ficheiro_Certificado) Then
            ClientCertificate = New X509Certificate2(Ficheiro_Certificado, CertificatePassword, X509KeyStorageFlags.DefaultKeySet)
        Else
            Throw New Exception(String.Format("Cannot find the certificate file {0}", Ficheiro_Certificado))
        End If

        ' May show a warning dialog or throw when the file is near or past its expiry. If it
        ' throws, no client is created.
        Certificate.CheckExpirationDate(ClientCertificate.NotAfter, Ficheiro_Certificado, "certificate")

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
        ' Transport mode means HTTPS, with the client certificate presented during the TLS
        ' handshake.
        BasicBinding.Security.Mode = BasicHttpSecurityMode.Transport
        BasicBinding.Security.Transport.ClientCredentialType = HttpClientCredentialType.Certificate

        Dim EndPoint As New EndpointAddress(WSUrl)

        Dim service As AT_ComunicacionSeries = Nothing
        service = New AT_ComunicacionSeries(BasicBinding, EndPoint)

        service.ClientCredentials.ClientCertificate.Certificate = ClientCertificate

        Dim debug As Boolean = False
        ' debug is fixed to False, so InspectorBehavior adds only this header inspector.
        ' ClientInspector clears the request headers except the action and inserts the security
        ' header on each call.
        Dim headers As New ClientInspector(New SecurityHeader(UserName, Password, PublicKeyCertificate))
        Dim inspector As New InspectorBehavior(headers, debug)
        ' The behavior has to be added before InnerChannel is first touched below, because
        ' building the channel is when endpoint behaviors are applied.
        service.ChannelFactory.Endpoint.Behaviors.Add(inspector)

        service.InnerChannel.OperationTimeout = New TimeSpan(0, 5, 0)

        Return service
    End Function


    Public Function MyRegistarSerie(paramJSON As String) As String

        ' ServicePointManager.SecurityProtocol is process-wide, so this setting also affects every
        ' other connection the process opens afterwards.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls13

        Dim par As MyRegistarSerieRequest = JsonConvert.DeserializeObject(Of MyRegistarSerieRequest)(paramJSON)

        'Força a data/hora com 00:00:00 para prevenir Erro 3102
        par.dataInicioPrevUtiliz = par.dataInicioPrevUtiliz.Date

        ' The service's response object goes back to the caller as JSON, using the proxy type's
        ' own member names.
        Dim ret As String = JsonConvert.SerializeObject(Me.registarSerie(par.serie, par.tipoSerie, par.classeDoc, par.tipoDoc, par.numInicialSeq, par.dataInicioPrevUtiliz, par.numCertSWFatur, par.meioProcessamento))

        Return ret

    End Function

End Class
End Namespace
