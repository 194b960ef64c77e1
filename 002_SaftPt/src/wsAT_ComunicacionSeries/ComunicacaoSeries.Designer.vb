Namespace wsAT_ComunicacionSeries
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://at.gov.pt/")>  _
    Partial Public Class seriesResp
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private infoSerieField As seriesInfo
        
        Private infoResultOperField As operationResultInfo
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property infoSerie() As seriesInfo
            Get
                Return Me.infoSerieField
            End Get
            Set
                Me.infoSerieField = value
                Me.RaisePropertyChanged("infoSerie")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property infoResultOper() As operationResultInfo
            Get
                Return Me.infoResultOperField
            End Get
            Set
                Me.infoResultOperField = value
                Me.RaisePropertyChanged("infoResultOper")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://at.gov.pt/")>  _
    Partial Public Class seriesInfo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private serieField As String
        
        Private tipoSerieField As String
        
        Private classeDocField As String
        
        Private tipoDocField As String
        
        Private numInicialSeqField As String
        
        Private numFinalSeqField As String
        
        Private dataInicioPrevUtilizField As Date
        
        Private seqUltimoDocEmitidoField As String
        
        Private meioProcessamentoField As String
        
        Private numCertSWFaturField As String
        
        Private codValidacaoSerieField As String
        
        Private dataRegistoField As Date
        
        Private estadoField As String
        
        Private motivoEstadoField As String
        
        Private justificacaoField As String
        
        Private dataEstadoField As Date
        
        Private nifComunicouField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property serie() As String
            Get
                Return Me.serieField
            End Get
            Set
                Me.serieField = value
                Me.RaisePropertyChanged("serie")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property tipoSerie() As String
            Get
                Return Me.tipoSerieField
            End Get
            Set
                Me.tipoSerieField = value
                Me.RaisePropertyChanged("tipoSerie")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property classeDoc() As String
            Get
                Return Me.classeDocField
            End Get
            Set
                Me.classeDocField = value
                Me.RaisePropertyChanged("classeDoc")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property tipoDoc() As String
            Get
                Return Me.tipoDocField
            End Get
            Set
                Me.tipoDocField = value
                Me.RaisePropertyChanged("tipoDoc")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property numInicialSeq() As String
            Get
                Return Me.numInicialSeqField
            End Get
            Set
                Me.numInicialSeqField = value
                Me.RaisePropertyChanged("numInicialSeq")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=5)>  _
        Public Property numFinalSeq() As String
            Get
                Return Me.numFinalSeqField
            End Get
            Set
                Me.numFinalSeqField = value
                Me.RaisePropertyChanged("numFinalSeq")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=6)>  _
        Public Property dataInicioPrevUtiliz() As Date
            Get
                Return Me.dataInicioPrevUtilizField
            End Get
            Set
                Me.dataInicioPrevUtilizField = value
                Me.RaisePropertyChanged("dataInicioPrevUtiliz")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=7)>  _
        Public Property seqUltimoDocEmitido() As String
            Get
                Return Me.seqUltimoDocEmitidoField
            End Get
            Set
                Me.seqUltimoDocEmitidoField = value
                Me.RaisePropertyChanged("seqUltimoDocEmitido")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=8)>  _
        Public Property meioProcessamento() As String
            Get
                Return Me.meioProcessamentoField
            End Get
            Set
                Me.meioProcessamentoField = value
                Me.RaisePropertyChanged("meioProcessamento")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=9)>  _
        Public Property numCertSWFatur() As String
            Get
                Return Me.numCertSWFaturField
            End Get
            Set
                Me.numCertSWFaturField = value
                Me.RaisePropertyChanged("numCertSWFatur")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=10)>  _
        Public Property codValidacaoSerie() As String
            Get
                Return Me.codValidacaoSerieField
            End Get
            Set
                Me.codValidacaoSerieField = value
                Me.RaisePropertyChanged("codValidacaoSerie")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=11)>  _
        Public Property dataRegisto() As Date
            Get
                Return Me.dataRegistoField
            End Get
            Set
                Me.dataRegistoField = value
                Me.RaisePropertyChanged("dataRegisto")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=12)>  _
        Public Property estado() As String
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
                Me.RaisePropertyChanged("estado")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=13)>  _
        Public Property motivoEstado() As String
            Get
                Return Me.motivoEstadoField
            End Get
            Set
                Me.motivoEstadoField = value
                Me.RaisePropertyChanged("motivoEstado")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=14)>  _
        Public Property justificacao() As String
            Get
                Return Me.justificacaoField
            End Get
            Set
                Me.justificacaoField = value
                Me.RaisePropertyChanged("justificacao")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=15)>  _
        Public Property dataEstado() As Date
            Get
                Return Me.dataEstadoField
            End Get
            Set
                Me.dataEstadoField = value
                Me.RaisePropertyChanged("dataEstado")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=16)>  _
        Public Property nifComunicou() As String
            Get
                Return Me.nifComunicouField
            End Get
            Set
                Me.nifComunicouField = value
                Me.RaisePropertyChanged("nifComunicou")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://at.gov.pt/")>  _
    Partial Public Class consultSeriesResp
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private infoSerieField() As seriesInfo
        
        Private infoResultOperField As operationResultInfo
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("infoSerie", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property infoSerie() As seriesInfo()
            Get
                Return Me.infoSerieField
            End Get
            Set
                Me.infoSerieField = value
                Me.RaisePropertyChanged("infoSerie")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property infoResultOper() As operationResultInfo
            Get
                Return Me.infoResultOperField
            End Get
            Set
                Me.infoResultOperField = value
                Me.RaisePropertyChanged("infoResultOper")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://at.gov.pt/")>  _
    Partial Public Class operationResultInfo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private codResultOperField As String
        
        Private msgResultOperField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="integer", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property codResultOper() As String
            Get
                Return Me.codResultOperField
            End Get
            Set
                Me.codResultOperField = value
                Me.RaisePropertyChanged("codResultOper")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property msgResultOper() As String
            Get
                Return Me.msgResultOperField
            End Get
            Set
                Me.msgResultOperField = value
                Me.RaisePropertyChanged("msgResultOper")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            Dim propertyChanged As System.ComponentModel.PropertyChangedEventHandler = Me.PropertyChangedEvent
            If (Not (propertyChanged) Is Nothing) Then
                propertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
            End If
        End Sub
    End Class
    
End Namespace
