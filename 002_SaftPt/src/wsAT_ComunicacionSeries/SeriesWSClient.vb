' Gives a WCF client for the SeriesWS contract with four operations: registarSerie,
' finalizarSerie, consultarSeries and anularSerie. Each operation has a synchronous form and a
' task-returning form. For each operation, a request-typed member implements the contract and
' passes the request to the ClientBase channel. A field-list overload fills a new request object
' and sends it back through that contract member by casting Me to SeriesWS. Synchronous field
' overloads return only the inner result from the response wrapper, while task-returning field
' overloads return the whole wrapper. The task-returning contract members run the synchronous
' member on a thread-pool task, so every path ends at the same blocking channel call.
Option Strict On
Option Explicit On

Namespace wsAT_ComunicacionSeries
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class SeriesWSClient
        Inherits System.ServiceModel.ClientBase(Of SaftPt.wsAT_ComunicacionSeries.SeriesWS)
        Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS
        
        ''' <summary>
        ''' Takes binding, address and behaviors for the SeriesWS contract entirely from the
        ''' application configuration file; nothing is set in code.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' endpointConfigurationName picks one named client endpoint from configuration, which
        ''' matters when more than one endpoint is declared for this contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The string address replaces the address of the named configuration entry; binding and
        ''' behaviors still come from that entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Binding and address are given in code, so this constructor needs no configuration entry
        ''' at all.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Contract member that sends an already built request over the ClientBase channel;
        ''' EditorBrowsable Advanced hides it from normal IntelliSense lists, so the field-list
        ''' overload below is the usual entry point.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function registarSerie(ByVal request As SaftPt.wsAT_ComunicacionSeries.registarSerieRequest) As SaftPt.wsAT_ComunicacionSeries.registarSerieResponse Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.registarSerie
            ' ClientBase creates the channel on first use. Service faults and transport failures
            ' reach the caller as exceptions from this line.
            Return MyBase.Channel.registarSerie(request)
        End Function
        
        ''' <summary>
        ''' Copies the arguments one to one into a new registarSerieRequest. No argument is checked
        ''' here, so empty or Nothing strings are left for the service to judge.
        ''' dataInicioPrevUtiliz is a plain Date, so it cannot be left unset through this overload.
        ''' </summary>
        Public Function registarSerie(ByVal serie As String, ByVal tipoSerie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal numInicialSeq As String, ByVal dataInicioPrevUtiliz As Date, ByVal numCertSWFatur As String, ByVal meioProcessamento As String) As SaftPt.wsAT_ComunicacionSeries.seriesResp
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.registarSerieRequest = New SaftPt.wsAT_ComunicacionSeries.registarSerieRequest()
            inValue.serie = serie
            inValue.tipoSerie = tipoSerie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.numInicialSeq = numInicialSeq
            inValue.dataInicioPrevUtiliz = dataInicioPrevUtiliz
            inValue.numCertSWFatur = numCertSWFatur
            inValue.meioProcessamento = meioProcessamento
            ' The cast to SeriesWS sends the call through the contract member above rather than
            ' this overload. Only the registarSerieResp part of the response wrapper is handed
            ' back.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).registarSerie(inValue).registarSerieResp
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function registarSerieAsync(ByVal request As SaftPt.wsAT_ComunicacionSeries.registarSerieRequest) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.registarSerieResponse) Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.registarSerieAsync
            ' Mono's WCF does not pair the task-based member with registarSerie and would send and read
            ' another message format, so the synchronous operation runs on a task.
            Return System.Threading.Tasks.Task.Run(Function() Me.registarSerie(request))
        End Function
        
        ''' <summary>
        ''' Unlike the synchronous overload, the task yields the whole registarSerieResponse, so
        ''' callers read registarSerieResp from the task's result themselves.
        ''' </summary>
        Public Function registarSerieAsync(ByVal serie As String, ByVal tipoSerie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal numInicialSeq As String, ByVal dataInicioPrevUtiliz As Date, ByVal numCertSWFatur As String, ByVal meioProcessamento As String) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.registarSerieResponse)
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.registarSerieRequest = New SaftPt.wsAT_ComunicacionSeries.registarSerieRequest()
            inValue.serie = serie
            inValue.tipoSerie = tipoSerie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.numInicialSeq = numInicialSeq
            inValue.dataInicioPrevUtiliz = dataInicioPrevUtiliz
            inValue.numCertSWFatur = numCertSWFatur
            inValue.meioProcessamento = meioProcessamento
            ' Ends in the Task.Run member above. The blocking call holds a pool thread until the
            ' service answers, no cancellation token is accepted, and any exception is stored in
            ' the task and rethrown when it is awaited or its Result is read.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).registarSerieAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function finalizarSerie(ByVal request As SaftPt.wsAT_ComunicacionSeries.finalizarSerieRequest) As SaftPt.wsAT_ComunicacionSeries.finalizarSerieResponse Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.finalizarSerie
            Return MyBase.Channel.finalizarSerie(request)
        End Function
        
        ''' <summary>
        ''' Builds a finalizarSerieRequest from the arguments unchanged. seqUltimoDocEmitido is a
        ''' String, so any number formatting is the caller's job.
        ''' </summary>
        Public Function finalizarSerie(ByVal serie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal codValidacaoSerie As String, ByVal seqUltimoDocEmitido As String, ByVal justificacao As String) As SaftPt.wsAT_ComunicacionSeries.seriesResp
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.finalizarSerieRequest = New SaftPt.wsAT_ComunicacionSeries.finalizarSerieRequest()
            inValue.serie = serie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.codValidacaoSerie = codValidacaoSerie
            inValue.seqUltimoDocEmitido = seqUltimoDocEmitido
            inValue.justificacao = justificacao
            ' Returns only finalizarSerieResp; the rest of the response wrapper is dropped.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).finalizarSerie(inValue).finalizarSerieResp
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function finalizarSerieAsync(ByVal request As SaftPt.wsAT_ComunicacionSeries.finalizarSerieRequest) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.finalizarSerieResponse) Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.finalizarSerieAsync
            ' Mono's WCF does not pair the task-based member with finalizarSerie and would send and read
            ' another message format, so the synchronous operation runs on a task.
            Return System.Threading.Tasks.Task.Run(Function() Me.finalizarSerie(request))
        End Function
        
        ''' <summary>
        ''' The task result is the full finalizarSerieResponse, not the unwrapped finalizarSerieResp
        ''' that the synchronous overload returns.
        ''' </summary>
        Public Function finalizarSerieAsync(ByVal serie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal codValidacaoSerie As String, ByVal seqUltimoDocEmitido As String, ByVal justificacao As String) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.finalizarSerieResponse)
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.finalizarSerieRequest = New SaftPt.wsAT_ComunicacionSeries.finalizarSerieRequest()
            inValue.serie = serie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.codValidacaoSerie = codValidacaoSerie
            inValue.seqUltimoDocEmitido = seqUltimoDocEmitido
            inValue.justificacao = justificacao
            ' Runs through the Task.Run contract member, so the work is the same blocking call
            ' moved onto a pool thread.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).finalizarSerieAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function consultarSeries(ByVal request As SaftPt.wsAT_ComunicacionSeries.consultarSeriesRequest) As SaftPt.wsAT_ComunicacionSeries.consultarSeriesResponse Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.consultarSeries
            Return MyBase.Channel.consultarSeries(request)
        End Function
        
        ''' <summary>
        ''' dataRegistoDe and dataRegistoAte are non-nullable Date values, so this overload cannot
        ''' leave them out. A Date the caller never sets is 1 January of year 1.
        ''' </summary>
        Public Function consultarSeries(ByVal serie As String, ByVal tipoSerie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal codValidacaoSerie As String, ByVal dataRegistoDe As Date, ByVal dataRegistoAte As Date, ByVal estado As String, ByVal meioProcessamento As String) As SaftPt.wsAT_ComunicacionSeries.consultSeriesResp
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.consultarSeriesRequest = New SaftPt.wsAT_ComunicacionSeries.consultarSeriesRequest()
            inValue.serie = serie
            inValue.tipoSerie = tipoSerie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.codValidacaoSerie = codValidacaoSerie
            inValue.dataRegistoDe = dataRegistoDe
            inValue.dataRegistoAte = dataRegistoAte
            inValue.estado = estado
            inValue.meioProcessamento = meioProcessamento
            ' Returns consultarSeriesResp, a different type (consultSeriesResp) from the
            ' seriesResp that the other three operations return.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).consultarSeries(inValue).consultarSeriesResp
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function consultarSeriesAsync(ByVal request As SaftPt.wsAT_ComunicacionSeries.consultarSeriesRequest) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.consultarSeriesResponse) Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.consultarSeriesAsync
            ' Mono's WCF does not pair the task-based member with consultarSeries and would send and read
            ' another message format, so the synchronous operation runs on a task.
            Return System.Threading.Tasks.Task.Run(Function() Me.consultarSeries(request))
        End Function
        
        ''' <summary>
        ''' The task yields the whole consultarSeriesResponse; the caller unwraps
        ''' consultarSeriesResp.
        ''' </summary>
        Public Function consultarSeriesAsync(ByVal serie As String, ByVal tipoSerie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal codValidacaoSerie As String, ByVal dataRegistoDe As Date, ByVal dataRegistoAte As Date, ByVal estado As String, ByVal meioProcessamento As String) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.consultarSeriesResponse)
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.consultarSeriesRequest = New SaftPt.wsAT_ComunicacionSeries.consultarSeriesRequest()
            inValue.serie = serie
            inValue.tipoSerie = tipoSerie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.codValidacaoSerie = codValidacaoSerie
            inValue.dataRegistoDe = dataRegistoDe
            inValue.dataRegistoAte = dataRegistoAte
            inValue.estado = estado
            inValue.meioProcessamento = meioProcessamento
            ' Ends in the Task.Run member, so errors show up only when the returned task is
            ' awaited or its Result is read.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).consultarSeriesAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function anularSerie(ByVal request As SaftPt.wsAT_ComunicacionSeries.anularSerieRequest) As SaftPt.wsAT_ComunicacionSeries.anularSerieResponse Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.anularSerie
            Return MyBase.Channel.anularSerie(request)
        End Function
        
        ''' <summary>
        ''' declaracaoNaoEmissao is a Boolean, so it always carries True or False here and defaults
        ''' to False. The other arguments are passed through unchecked.
        ''' </summary>
        Public Function anularSerie(ByVal serie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal codValidacaoSerie As String, ByVal motivo As String, ByVal declaracaoNaoEmissao As Boolean) As SaftPt.wsAT_ComunicacionSeries.seriesResp
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.anularSerieRequest = New SaftPt.wsAT_ComunicacionSeries.anularSerieRequest()
            inValue.serie = serie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.codValidacaoSerie = codValidacaoSerie
            inValue.motivo = motivo
            inValue.declaracaoNaoEmissao = declaracaoNaoEmissao
            ' Returns only anularSerieResp from the response wrapper.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).anularSerie(inValue).anularSerieResp
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function anularSerieAsync(ByVal request As SaftPt.wsAT_ComunicacionSeries.anularSerieRequest) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.anularSerieResponse) Implements SaftPt.wsAT_ComunicacionSeries.SeriesWS.anularSerieAsync
            ' Mono's WCF does not pair the task-based member with anularSerie and would send and read
            ' another message format, so the synchronous operation runs on a task.
            Return System.Threading.Tasks.Task.Run(Function() Me.anularSerie(request))
        End Function
        
        ''' <summary>
        ''' The task yields the full anularSerieResponse rather than the unwrapped result.
        ''' </summary>
        Public Function anularSerieAsync(ByVal serie As String, ByVal classeDoc As String, ByVal tipoDoc As String, ByVal codValidacaoSerie As String, ByVal motivo As String, ByVal declaracaoNaoEmissao As Boolean) As System.Threading.Tasks.Task(Of SaftPt.wsAT_ComunicacionSeries.anularSerieResponse)
            Dim inValue As SaftPt.wsAT_ComunicacionSeries.anularSerieRequest = New SaftPt.wsAT_ComunicacionSeries.anularSerieRequest()
            inValue.serie = serie
            inValue.classeDoc = classeDoc
            inValue.tipoDoc = tipoDoc
            inValue.codValidacaoSerie = codValidacaoSerie
            inValue.motivo = motivo
            inValue.declaracaoNaoEmissao = declaracaoNaoEmissao
            ' Runs through the Task.Run contract member above, so it blocks a pool thread for the
            ' length of the call.
            Return CType(Me,SaftPt.wsAT_ComunicacionSeries.SeriesWS).anularSerieAsync(inValue)
        End Function
    End Class
End Namespace
