' Declares a WCF service contract with four operations: registarSerie, finalizarSerie,
' consultarSeries and anularSerie. Each is offered both as a blocking call and as a Task-returning
' call. Each blocking and Task pair carries identical Action and ReplyAction strings, so both
' forms send and expect the same SOAP messages and a caller may use either one. Requests and
' responses are the message types named in each signature, and endpoint configuration locates the
' contract through its ConfigurationName.
Option Strict On
Option Explicit On


Namespace wsAT_ComunicacionSeries
    
    ''' <summary>
    ''' ConfigurationName is the key that endpoint entries in application configuration must use to
    ''' bind to this contract, so changing this string breaks existing configuration even if the
    ''' interface name stays the same.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://at.gov.pt/", ConfigurationName:="wsAT_ComunicacionSeries.SeriesWS")>  _
    Public Interface SeriesWS
        
        ''' <summary>
        ''' XmlSerializerFormat makes the request and response types travel through XmlSerializer
        ''' rather than the data contract serializer, and SupportFaults lets declared faults use
        ''' that serializer as well; the return value is named registarSerieResp in the message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/registarSerieRequest", ReplyAction:="http://at.gov.pt/SeriesWS/registarSerieResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>  _
        Function registarSerie(ByVal request As registarSerieRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="registarSerieResp")> registarSerieResponse
        
        ''' <summary>
        ''' Shares registarSerie's Action and ReplyAction, so awaiting this Task performs the same
        ''' exchange without blocking the calling thread; unlike the blocking form it carries no
        ''' XmlSerializerFormat attribute of its own.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/registarSerieRequest", ReplyAction:="http://at.gov.pt/SeriesWS/registarSerieResponse")>  _
        Function registarSerieAsync(ByVal request As registarSerieRequest) As System.Threading.Tasks.Task(Of registarSerieResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/finalizarSerieRequest", ReplyAction:="http://at.gov.pt/SeriesWS/finalizarSerieResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>  _
        Function finalizarSerie(ByVal request As finalizarSerieRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="finalizarSerieResp")> finalizarSerieResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/finalizarSerieRequest", ReplyAction:="http://at.gov.pt/SeriesWS/finalizarSerieResponse")>  _
        Function finalizarSerieAsync(ByVal request As finalizarSerieRequest) As System.Threading.Tasks.Task(Of finalizarSerieResponse)
        
        ''' <summary>
        ''' Same pattern as the other operations: the blocking form names its return
        ''' consultarSeriesResp and opts into XmlSerializer, and its Task twin below reuses the same
        ''' action strings.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/consultarSeriesRequest", ReplyAction:="http://at.gov.pt/SeriesWS/consultarSeriesResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>  _
        Function consultarSeries(ByVal request As consultarSeriesRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="consultarSeriesResp")> consultarSeriesResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/consultarSeriesRequest", ReplyAction:="http://at.gov.pt/SeriesWS/consultarSeriesResponse")>  _
        Function consultarSeriesAsync(ByVal request As consultarSeriesRequest) As System.Threading.Tasks.Task(Of consultarSeriesResponse)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/anularSerieRequest", ReplyAction:="http://at.gov.pt/SeriesWS/anularSerieResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>  _
        Function anularSerie(ByVal request As anularSerieRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="anularSerieResp")> anularSerieResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://at.gov.pt/SeriesWS/anularSerieRequest", ReplyAction:="http://at.gov.pt/SeriesWS/anularSerieResponse")>  _
        Function anularSerieAsync(ByVal request As anularSerieRequest) As System.Threading.Tasks.Task(Of anularSerieResponse)
    End Interface
End Namespace
