' Holds one transport document's data in the shape XmlSerializer reads and writes for the
' documentosTransporte service namespace. Most backing fields are exposed by a property whose
' XmlElement Order fixes the element sequence, from TaxRegistrationNumber (0) to Line (18). Each
' setter stores the value and then raises PropertyChanged with the property's name, so bound views
' refresh on every assignment, including those made by the serializer while it reads. What gets
' written follows the serializer's conventions: properties left as Nothing are omitted,
' MovementEndTime appears only when its Specified flag is True, and the Line array becomes
' repeated Line elements.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace wsAT_DocumentosTransporte
    
    ''' <summary>
    ''' XmlType puts the type in the service namespace, while the Unqualified form on each element
    ''' writes the child elements without a namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://servicos.portaldasfinancas.gov.pt/sgdtws/documentosTransporte/")>  _
    Public Class StockMovement
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The serializer reads and writes through the public properties, not these fields, so
        ''' deserializing raises PropertyChanged once per element read.
        ''' </summary>
        Private taxRegistrationNumberField As String
        
        Private companyNameField As String
        
        Private companyAddressField As AddressStructurePT
        
        Private documentNumberField As String
        
        Private aTCUDField As String
        
        Private aTDocCodeIDField As String
        
        Private movementStatusField As MovementStatus
        
        Private movementDateField As Date
        
        Private movementTypeField As MovementType
        
        Private CustomerTaxIDField As String
        
        Private SupplierTaxIDField As String
        
        Private itemField As String
        
        Private itemElementNameField As ItemChoiceType
        
        Private customerAddressField As AddressStructurePT
        
        Private customerNameField As String
        
        Private addressToField As AddressStructurePT
        
        Private addressFromField As AddressStructurePT
        
        Private movementEndTimeField As Date
        
        ''' <summary>
        ''' A Date can never be Nothing, so this flag alone records whether an end time is present.
        ''' </summary>
        Private movementEndTimeFieldSpecified As Boolean
        
        Private movementStartTimeField As Date
        
        Private vehicleIDField As String
        
        ''' <summary>
        ''' Both Nothing and an empty array produce no Line elements on output.
        ''' </summary>
        Private lineField() As Line
        
        ''' <summary>
        ''' DataType integer sets the schema type of the element, while the value stays a String in
        ''' code. Once one member has an Order, XmlSerializer requires one on every serialized
        ''' member, so a new property needs its own Order number.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="integer", Order:=0)>  _
        Public Property TaxRegistrationNumber() As String
            Get
                Return Me.taxRegistrationNumberField
            End Get
            Set
                Me.taxRegistrationNumberField = value
                ' The event is raised after the store, so handlers that read the property see the
                ' new value. There is no equality check, so assigning the same value notifies
                ' again.
                Me.RaisePropertyChanged("TaxRegistrationNumber")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property CompanyName() As String
            Get
                Return Me.companyNameField
            End Get
            Set
                Me.companyNameField = value
                Me.RaisePropertyChanged("CompanyName")
            End Set
        End Property
        
        ''' <summary>
        ''' A Nothing address is left out of the XML, not written as an empty element; the same
        ''' holds for the other AddressStructurePT properties.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property CompanyAddress() As AddressStructurePT
            Get
                Return Me.companyAddressField
            End Get
            Set
                Me.companyAddressField = value
                Me.RaisePropertyChanged("CompanyAddress")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property DocumentNumber() As String
            Get
                Return Me.documentNumberField
            End Get
            Set
                Me.documentNumberField = value
                Me.RaisePropertyChanged("DocumentNumber")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property ATCUD() As String
            Get
                Return Me.aTCUDField
            End Get
            Set
                Me.aTCUDField = value
                Me.RaisePropertyChanged("ATCUD")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=5)>  _
        Public Property ATDocCodeID() As String
            Get
                Return Me.aTDocCodeIDField
            End Get
            Set
                Me.aTDocCodeIDField = value
                Me.RaisePropertyChanged("ATDocCodeID")
            End Set
        End Property
        
        ''' <summary>
        ''' MovementStatus is a value type, so it is written on every serialization; if it was never
        ''' assigned, the enum's default value is written.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=6)>  _
        Public Property MovementStatus() As MovementStatus
            Get
                Return Me.movementStatusField
            End Get
            Set
                Me.movementStatusField = value
                Me.RaisePropertyChanged("MovementStatus")
            End Set
        End Property
        
        ''' <summary>
        ''' DataType date writes only the calendar part, as yyyy-MM-dd. For example, 2 March at
        ''' 14:30 is written as the date alone and the time is lost.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="date", Order:=7)>  _
        Public Property MovementDate() As Date
            Get
                Return Me.movementDateField
            End Get
            Set
                Me.movementDateField = value
                Me.RaisePropertyChanged("MovementDate")
            End Set
        End Property
        
        ''' <summary>
        ''' Like MovementStatus, this value type has no Specified flag, so it is written on every
        ''' serialization.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=8)>  _
        Public Property MovementType() As MovementType
            Get
                Return Me.movementTypeField
            End Get
            Set
                Me.movementTypeField = value
                Me.RaisePropertyChanged("MovementType")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=9)>  _
        Public Property CustomerTaxID() As String
            Get
                Return Me.CustomerTaxIDField
            End Get
            Set
                Me.CustomerTaxIDField = value
                Me.RaisePropertyChanged("CustomerTaxID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=10)>  _
        Public Property SupplierTaxID() As String
            Get
                Return Me.SupplierTaxIDField
            End Get
            Set
                Me.SupplierTaxIDField = value
                Me.RaisePropertyChanged("SupplierTaxID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=11)>  _
        Public Property CustomerAddress() As AddressStructurePT
            Get
                Return Me.customerAddressField
            End Get
            Set
                Me.customerAddressField = value
                Me.RaisePropertyChanged("CustomerAddress")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=12)>  _
        Public Property CustomerName() As String
            Get
                Return Me.customerNameField
            End Get
            Set
                Me.customerNameField = value
                Me.RaisePropertyChanged("CustomerName")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=13)>  _
        Public Property AddressTo() As AddressStructurePT
            Get
                Return Me.addressToField
            End Get
            Set
                Me.addressToField = value
                Me.RaisePropertyChanged("AddressTo")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=14)>  _
        Public Property AddressFrom() As AddressStructurePT
            Get
                Return Me.addressFromField
            End Get
            Set
                Me.addressFromField = value
                Me.RaisePropertyChanged("AddressFrom")
            End Set
        End Property
        
        ''' <summary>
        ''' Written only when MovementEndTimeSpecified is True. This setter does not set that flag,
        ''' so a caller who assigns an end time must set both.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=15)>  _
        Public Property MovementEndTime() As Date
            Get
                Return Me.movementEndTimeField
            End Get
            Set
                Me.movementEndTimeField = value
                Me.RaisePropertyChanged("MovementEndTime")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. When reading, the serializer sets it to
        ''' True if a MovementEndTime element is present.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property MovementEndTimeSpecified() As Boolean
            Get
                Return Me.movementEndTimeFieldSpecified
            End Get
            Set
                Me.movementEndTimeFieldSpecified = value
                Me.RaisePropertyChanged("MovementEndTimeSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' With no Specified companion, this element is written on every serialization, as the year
        ''' 1 value if it was never assigned.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=16)>  _
        Public Property MovementStartTime() As Date
            Get
                Return Me.movementStartTimeField
            End Get
            Set
                Me.movementStartTimeField = value
                Me.RaisePropertyChanged("MovementStartTime")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=17)>  _
        Public Property VehicleID() As String
            Get
                Return Me.vehicleIDField
            End Get
            Set
                Me.vehicleIDField = value
                Me.RaisePropertyChanged("VehicleID")
            End Set
        End Property
        
        ''' <summary>
        ''' The named XmlElement on an array writes each item as its own Line element directly
        ''' inside the parent, with no wrapping element. Array order becomes element order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Line", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=18)>  _
        Public Property Line() As Line()
            Get
                Return Me.lineField
            End Get
            Set
                Me.lineField = value
                Me.RaisePropertyChanged("Line")
            End Set
        End Property
        
        ''' <summary>
        ''' No handler is required: RaiseEvent does nothing when nothing is subscribed.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected, so derived types can notify for their own properties. The property name is
        ''' passed as a string literal, so renaming a property means changing its literal in the
        ''' setter too.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
