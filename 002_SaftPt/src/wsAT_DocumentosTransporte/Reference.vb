' Defines the XML-serializable payload types and the WCF client for a transport-document
' submission service. A caller fills a StockMovement and passes it to
' documentosTransporteClient.envioDocumentoTransporte, which wraps it in a request message and
' sends it over the channel through the documentosTransporte contract. The client then unwraps the
' reply into a StockMovementResponse that carries status entries and the returned document
' identifiers. Every data class follows one pattern: a private backing field per property,
' XmlElement Order values that fix the element sequence, and a setter that stores the value and
' then raises PropertyChanged with the property's name. MovementStatus and MovementType are
' written to XML by member name, so their numeric values never reach the wire.
Option Strict On
Option Explicit On


Namespace wsAT_DocumentosTransporte
    
    ''' <summary>
    ''' Address block for transport documents; its four elements are always written in the order
    ''' Addressdetail, City, PostalCode, Country, as set by the Order values on the properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Class AddressStructurePT
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private addressdetailField As String
        
        Private cityField As String
        
        Private postalCodeField As String
        
        ''' <summary>
        ''' Initialized to "PT", so a freshly constructed address serializes with that country
        ''' unless a caller assigns another value; assigning Nothing drops the element from the
        ''' output.
        ''' </summary>
        Private countryField As String = "PT"
        
        ''' <summary>
        ''' Unqualified form writes this child element without a namespace prefix even though the
        ''' type itself belongs to the service namespace; Order must stay unique and consistent
        ''' across all properties of the class, or XmlSerializer rejects the type.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property Addressdetail() As String
            Get
                Return Me.addressdetailField
            End Get
            Set
                ' The setter stores first and then notifies, so handlers reading the property see
                ' the new value; there is no equality check, so reassigning the same text still
                ' raises PropertyChanged.
                Me.addressdetailField = value
                Me.RaisePropertyChanged("Addressdetail")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
                Me.RaisePropertyChanged("City")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property PostalCode() As String
            Get
                Return Me.postalCodeField
            End Get
            Set
                Me.postalCodeField = value
                Me.RaisePropertyChanged("PostalCode")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property Country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
                Me.RaisePropertyChanged("Country")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Shared by all setters in the class; RaiseEvent does nothing when no handler is attached,
        ''' so unbound instances pay only for the event-args allocation.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One status entry returned by the service, pairing a return code with its message text.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Class ResponseStatus
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private returnCodeField As String
        
        Private returnMessageField As String
        
        ''' <summary>
        ''' Declared as xs:integer in the schema but held as String, so the serializer copies the
        ''' digits as text and any numeric comparison requires the caller to parse it first.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer", Order:=0)>  _
        Public Property ReturnCode() As String
            Get
                Return Me.returnCodeField
            End Get
            Set
                Me.returnCodeField = value
                Me.RaisePropertyChanged("ReturnCode")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property ReturnMessage() As String
            Get
                Return Me.returnMessageField
            End Get
            Set
                Me.returnMessageField = value
                Me.RaisePropertyChanged("ReturnMessage")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply payload extracted by documentosTransporteClient.envioDocumentoTransporte and handed
    ''' back to the caller; DocumentNumber, ATCUD and ATDocCodeID are plain strings filled from the
    ''' reply, and any of them is Nothing when its element is absent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Class StockMovementResponse
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private responseStatusField() As ResponseStatus
        
        Private documentNumberField As String
        
        Private aTCUDField As String
        
        Private aTDocCodeIDField As String
        
        ''' <summary>
        ''' Naming the element on an array property makes each item a repeated sibling
        ''' ResponseStatus element with no wrapping container; a reply with three such elements
        ''' yields a three-item array, and with none the property stays Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("ResponseStatus", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property ResponseStatus() As ResponseStatus()
            Get
                Return Me.responseStatusField
            End Get
            Set
                Me.responseStatusField = value
                Me.RaisePropertyChanged("ResponseStatus")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property DocumentNumber() As String
            Get
                Return Me.documentNumberField
            End Get
            Set
                Me.documentNumberField = value
                Me.RaisePropertyChanged("DocumentNumber")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property ATCUD() As String
            Get
                Return Me.aTCUDField
            End Get
            Set
                Me.aTCUDField = value
                Me.RaisePropertyChanged("ATCUD")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property ATDocCodeID() As String
            Get
                Return Me.aTDocCodeIDField
            End Get
            Set
                Me.aTDocCodeIDField = value
                Me.RaisePropertyChanged("ATDocCodeID")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Class OrderReferences
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private originatingONField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property OriginatingON() As String
            Get
                Return Me.originatingONField
            End Get
            Set
                Me.originatingONField = value
                Me.RaisePropertyChanged("OriginatingON")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One line of the movement, with the order references listed first, followed by description,
    ''' quantity, unit and price.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Class Line
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private orderReferencesField() As OrderReferences
        
        Private productDescriptionField As String
        
        Private quantityField As Decimal
        
        Private unitOfMeasureField As String
        
        Private unitPriceField As Decimal
        
        ''' <summary>
        ''' Serialized like ResponseStatus, as repeated OrderReferences elements without a wrapper
        ''' element; Nothing or an empty array emits no such elements at all.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("OrderReferences", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property OrderReferences() As OrderReferences()
            Get
                Return Me.orderReferencesField
            End Get
            Set
                Me.orderReferencesField = value
                Me.RaisePropertyChanged("OrderReferences")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property ProductDescription() As String
            Get
                Return Me.productDescriptionField
            End Get
            Set
                Me.productDescriptionField = value
                Me.RaisePropertyChanged("ProductDescription")
            End Set
        End Property
        
        ''' <summary>
        ''' Quantity and UnitPrice are non-nullable Decimals with no matching Specified flag, so
        ''' they are always written; a line whose price was never set goes out as 0 instead of being
        ''' omitted.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property Quantity() As Decimal
            Get
                Return Me.quantityField
            End Get
            Set
                Me.quantityField = value
                Me.RaisePropertyChanged("Quantity")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property UnitOfMeasure() As String
            Get
                Return Me.unitOfMeasureField
            End Get
            Set
                Me.unitOfMeasureField = value
                Me.RaisePropertyChanged("UnitOfMeasure")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property UnitPrice() As Decimal
            Get
                Return Me.unitPriceField
            End Get
            Set
                Me.unitPriceField = value
                Me.RaisePropertyChanged("UnitPrice")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Marked IncludeInSchema false, so it is left out of the schema and serves the serializer as a
    ''' choice identifier; each XmlEnum text names the element chosen for a choice member, with
    ''' nothing before the colon.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/", IncludeInSchema:=false)>  _
    Public Enum ItemChoiceType
        
        <System.Xml.Serialization.XmlEnumAttribute(":CustomerTaxID")>  _
        CustomerTaxID = 0
        
        <System.Xml.Serialization.XmlEnumAttribute(":SupplierTaxID")>  _
        SupplierTaxID = 1
    End Enum
    
    ''' <summary>
    ''' Written and read by member name, so renaming a member changes the text sent on the wire,
    ''' while reordering the numeric values has no effect on the XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Enum MovementStatus
        
        N = 0
        
        T = 1
        
        A = 2
    End Enum
    
    ''' <summary>
    ''' Same rule as MovementStatus: the XML carries the member name, and any name the service
    ''' returns that is not listed here makes deserialization fail.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Enum MovementType
        
        GR = 0
        
        GT = 1
        
        GA = 2
        
        GC = 3
        
        GD = 4
    End Enum
    
    ''' <summary>
    ''' With IsWrapped false, the SOAP body carries the StockMovement element directly, with no
    ''' operation-named wrapper element around it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class envioDocumentoTransporteRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/", Order:=0)>  _
        Public envioDocumentoTransporteRequestElem As StockMovement
        
        ''' <summary>
        ''' The parameterless constructor lets WCF build the message when deserializing; the one
        ''' below is a convenience that only assigns the body member.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal envioDocumentoTransporteRequestElem As StockMovement)
            MyBase.New
            Me.envioDocumentoTransporteRequestElem = envioDocumentoTransporteRequestElem
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class envioDocumentoTransporteResponse
        
        ''' <summary>
        ''' The reply body is read straight into this StockMovementResponse; the client's wrapper
        ''' returns this field as it is, so Nothing here becomes Nothing for the caller.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/", Order:=0)>  _
        Public envioDocumentoTransporteResponseElem As StockMovementResponse
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal envioDocumentoTransporteResponseElem As StockMovementResponse)
            MyBase.New
            Me.envioDocumentoTransporteResponseElem = envioDocumentoTransporteResponseElem
        End Sub
    End Class
    
    ''' <summary>
    ''' Single-operation contract that endpoint configuration must reference by the
    ''' ConfigurationName given here.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/", ConfigurationName:="wsAT_DocumentosTransporte.documentosTransporte")>  _
    Public Interface documentosTransporte
        
        ''' <summary>
        ''' ReplyAction "*" lets the channel accept a reply whatever its action header, while
        ''' requests go out with the fixed Action; SupportFaults lets declared SOAP faults be read
        ''' through XmlSerializer, and a fault reaches the caller as an exception from the call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>  _
        Function envioDocumentoTransporte(ByVal request As envioDocumentoTransporteRequest) As envioDocumentoTransporteResponse
    End Interface
    
    ''' <summary>
    ''' ClientBase owns the channel lifetime, so an instance should be closed or aborted after use
    ''' like any WCF client; the constructors only choose how the endpoint is found.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class documentosTransporteClient
        Inherits System.ServiceModel.ClientBase(Of SaftPt.wsAT_DocumentosTransporte.documentosTransporte)
        Implements SaftPt.wsAT_DocumentosTransporte.documentosTransporte
        
        ''' <summary>
        ''' Uses the configured endpoint for this contract, which requires exactly one matching
        ''' endpoint entry in configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the named endpoint's binding and settings from configuration but sends to the
        ''' given address, so one configuration entry can serve several hosts.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration at all, because binding and address are supplied entirely in
        ''' code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Implements the contract member under a long private-looking name and forwards directly
        ''' to the channel; EditorBrowsable Advanced hides it from IntelliSense so callers use the
        ''' friendlier overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function wsAT_DocumentosTransporte_documentosTransporte_envioDocumentoTransporte(ByVal request As envioDocumentoTransporteRequest) As envioDocumentoTransporteResponse Implements documentosTransporte.envioDocumentoTransporte
            Return MyBase.Channel.envioDocumentoTransporte(request)
        End Function
        
        ''' <summary>
        ''' Convenience overload that hides the message-contract wrapper, so callers pass and
        ''' receive payload objects only.
        ''' </summary>
        Public Function envioDocumentoTransporte(ByVal envioDocumentoTransporteRequestElem As StockMovement) As StockMovementResponse
            Dim inValue As envioDocumentoTransporteRequest = New envioDocumentoTransporteRequest()
            inValue.envioDocumentoTransporteRequestElem = envioDocumentoTransporteRequestElem
            ' Casting Me to the contract interface routes the call through the forwarding
            ' implementation above and from there to the channel, so faults and communication
            ' errors propagate from here as exceptions.
            Dim retVal As envioDocumentoTransporteResponse = CType(Me,documentosTransporte).envioDocumentoTransporte(inValue)
            Return retVal.envioDocumentoTransporteResponseElem
        End Function
    End Class
End Namespace
