Option Strict On
Option Explicit On


Namespace wsAT_ComunicacionSeries
    
    ''' <summary>
    ''' Request and response messages of the four SeriesWS operations. Each body is wrapped in an
    ''' element named after the operation in namespace http://at.gov.pt/, and its members are
    ''' written as unqualified child elements in the Order given.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="registarSerie", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class registarSerieRequest
        
        ''' <summary>
        ''' No Name is given, so each element is named after its field, and renaming a field changes
        ''' the XML sent. serie, classeDoc and tipoDoc appear in all four requests.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public serie As String
        
        ''' <summary>
        ''' tipoSerie is part of registarSerie and consultarSeries but not of finalizarSerie or
        ''' anularSerie.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public tipoSerie As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public classeDoc As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public tipoDoc As String
        
        ''' <summary>
        ''' Held as String but typed xs:integer, so it carries digits as text, such as "1", with no
        ''' Integer range limit on the client side.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>  _
        Public numInicialSeq As String
        
        ''' <summary>
        ''' The "date" DataType writes only yyyy-MM-dd, so 2030-01-15 13:45 goes out as 2030-01-15.
        ''' Because Date is a value type, this field is always written, and an unset value goes out
        ''' as 0001-01-01.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="date")>  _
        Public dataInicioPrevUtiliz As Date
        
        ''' <summary>
        ''' Another xs:integer held as text; the tests send "0".
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>  _
        Public numCertSWFatur As String
        
        ''' <summary>
        ''' Under these XmlElement settings, with no IsNullable, a Nothing string is left out of the
        ''' body. An empty string is written as an empty element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public meioProcessamento As String
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="registarSerieResponse", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class registarSerieResponse
        
        ''' <summary>
        ''' The only member of the reply. seriesResp carries infoResultOper and infoSerie, and the
        ''' same type comes back from finalizarSerie and anularSerie, so one piece of reading code
        ''' serves all three.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public registarSerieResp As seriesResp
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="finalizarSerie", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class finalizarSerieRequest
        
        ''' <summary>
        ''' Unlike registarSerie, this request identifies an existing series by serie, classeDoc and
        ''' tipoDoc together with the validation code.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public serie As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public classeDoc As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public tipoDoc As String
        
        ''' <summary>
        ''' Takes infoSerie.codValidacaoSerie from the registarSerie reply for the same series.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public codValidacaoSerie As String
        
        ''' <summary>
        ''' Sent as text in xs:integer form, such as "25".
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer")>  _
        Public seqUltimoDocEmitido As String
        
        ''' <summary>
        ''' The tests send both a sentence and an empty string here; the empty string goes out as an
        ''' empty element, not left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public justificacao As String
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="finalizarSerieResponse", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class finalizarSerieResponse
        
        ''' <summary>
        ''' Same seriesResp type as the registarSerie reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public finalizarSerieResp As seriesResp
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="consultarSeries", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class consultarSeriesRequest
        
        ''' <summary>
        ''' Each String field of this request acts as a filter, and passing Nothing leaves that
        ''' element out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public serie As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public tipoSerie As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public classeDoc As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public tipoDoc As String
        
        ''' <summary>
        ''' Here the validation code is optional, unlike in finalizarSerie and anularSerie, where it
        ''' selects the series.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public codValidacaoSerie As String
        
        ''' <summary>
        ''' dataRegistoDe and dataRegistoAte are Date values, so, unlike the string filters, they
        ''' are always sent, with the date only. The tests pass yesterday to tomorrow, or today to
        ''' today.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="date")>  _
        Public dataRegistoDe As Date
        
        ''' <summary>
        ''' Written the same way as dataRegistoDe: a non-nullable xs:date.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="date")>  _
        Public dataRegistoAte As Date
        
        ''' <summary>
        ''' Another string filter, left out when Nothing is passed.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=7),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public estado As String
        
        ''' <summary>
        ''' Optional filter; one test passes "PI" here and Nothing in the others.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=8),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public meioProcessamento As String
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="consultarSeriesResponse", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class consultarSeriesResponse
        
        ''' <summary>
        ''' Unlike the other three replies, this one uses consultSeriesResp, whose infoSerie the
        ''' tests read as a collection of several series.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public consultarSeriesResp As consultSeriesResp
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="anularSerie", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class anularSerieRequest
        
        ''' <summary>
        ''' anularSerie, like finalizarSerie, has no tipoSerie and needs the validation code.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public serie As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public classeDoc As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public tipoDoc As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public codValidacaoSerie As String
        
        ''' <summary>
        ''' Free text sent as is; the tests send "Erro".
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public motivo As String
        
        ''' <summary>
        ''' A Boolean is written as true or false and, being a value type, is always present. Left
        ''' unset, it sends false.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public declaracaoNaoEmissao As Boolean
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="anularSerieResponse", WrapperNamespace:="http://at.gov.pt/", IsWrapped:=true)>  _
    Partial Public Class anularSerieResponse
        
        ''' <summary>
        ''' Read the same way as the registarSerie reply, through seriesResp.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public anularSerieResp As seriesResp
    End Class
End Namespace
