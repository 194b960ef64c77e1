' STAND-IN for the Crystal Reports runtime, not the real one: the parameter, logon and export
' types that 005_CrystalReportsViewer uses, with only the members it calls.

Namespace CrystalDecisions.Shared

    ''' <summary>
    ''' Only two kinds in this stub; the library's enum also has DiscreteAndRangeValue, for a
    ''' parameter that accepts both single values and ranges.
    ''' </summary>
    Public Enum DiscreteOrRangeKind
        DiscreteValue = 0
        RangeValue = 1
    End Enum

    Public Enum ParameterValueKind
        NumberParameter = 0
        CurrencyParameter = 1
        BooleanParameter = 2
        DateParameter = 3
        StringParameter = 4
        DateTimeParameter = 5
        TimeParameter = 6
    End Enum

    Public MustInherit Class ParameterValue
    End Class

    Public Class ParameterDiscreteValue
        Inherits ParameterValue
        Public Property Value As Object
        Public Property Description As String = ""
    End Class

    ''' <summary>
    ''' Holds just the two ends in this stub; the library's range value also has LowerBoundType and
    ''' UpperBoundType, which say whether each end is included.
    ''' </summary>
    Public Class ParameterRangeValue
        Inherits ParameterValue
        Public Property StartValue As Object
        Public Property EndValue As Object
    End Class

    Public Class ParameterValues
        Inherits List(Of ParameterValue)
        Public Property IsNoValue As Boolean
    End Class

    ''' <summary>
    ''' What a parameter is, as the report file defines it: shared by the report's ParameterField
    ''' and the viewer's, so a prompt changed on one is seen on the other.
    ''' </summary>
    Friend Class ParameterDefinition
        Public Name As String
        Public PromptText As String
        Public Kind As ParameterValueKind
        Public RangeKind As DiscreteOrRangeKind
        Public IsOptional As Boolean
        Public DefaultValues As New ParameterValues
    End Class

    ''' <summary>
    ''' A parameter of a report with its current values. The report and a viewer showing it each
    ''' hold their own ParameterField (and values) over the same definition.
    ''' </summary>
    Public Class ParameterField
        Friend ReadOnly Definition As ParameterDefinition
        Private ReadOnly _currentValues As New ParameterValues

        ''' <summary>
        ''' Friend in this stub, so only the stub makes fields, each over an existing definition;
        ''' the library's ParameterField can also be made with New and no arguments.
        ''' </summary>
        Friend Sub New(definition As ParameterDefinition)
            Me.Definition = definition
        End Sub

        ''' <summary>A field over the same definition, holding a copy of the current values.</summary>
        Friend Function CopyForViewer() As ParameterField
            Dim copy As New ParameterField(Definition)
            copy.CurrentValues.AddRange(_currentValues)
            copy.CurrentValues.IsNoValue = _currentValues.IsNoValue
            Return copy
        End Function

        Public ReadOnly Property Name As String
            Get
                Return Definition.Name
            End Get
        End Property

        ''' <summary>
        ''' Read-only in this stub and always the definition's name; in the library it can be set,
        ''' which is how a field made in code gets its name.
        ''' </summary>
        Public ReadOnly Property ParameterFieldName As String
            Get
                Return Definition.Name
            End Get
        End Property

        Public Property PromptText As String
            Get
                Return Definition.PromptText
            End Get
            Set(value As String)
                Definition.PromptText = value
            End Set
        End Property

        ''' <summary>Empty for the main report's own parameters.</summary>
        Public ReadOnly Property ReportName As String = ""

        Public ReadOnly Property CurrentValues As ParameterValues
            Get
                Return _currentValues
            End Get
        End Property

        Public ReadOnly Property DefaultValues As ParameterValues
            Get
                Return Definition.DefaultValues
            End Get
        End Property

        Public ReadOnly Property DiscreteOrRangeKind As DiscreteOrRangeKind
            Get
                Return Definition.RangeKind
            End Get
        End Property

        Public ReadOnly Property ParameterValueKind As ParameterValueKind
            Get
                Return Definition.Kind
            End Get
        End Property

        Public ReadOnly Property ParameterValueType As ParameterValueKind
            Get
                Return Definition.Kind
            End Get
        End Property

        Public ReadOnly Property IsOptionalPrompt As Boolean
            Get
                Return Definition.IsOptional
            End Get
        End Property
    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)

        Default Public Overloads ReadOnly Property Item(name As String) As ParameterField
            Get
                Dim field = Find(Function(p) String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase))
                If field Is Nothing Then Throw New ArgumentException("Parámetro no encontrado en el informe: " & name)
                Return field
            End Get
        End Property
    End Class

    Public Class ConnectionInfo
        Public Property ServerName As String = ""
        Public Property DatabaseName As String = ""
        Public Property UserID As String = ""
        Public Property Password As String = ""
        Public Property IntegratedSecurity As Boolean
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo

        Public Function Clone() As TableLogOnInfo
            Dim c = ConnectionInfo
            Return New TableLogOnInfo With {.ConnectionInfo = New ConnectionInfo With {.ServerName = c.ServerName, .DatabaseName = c.DatabaseName,
                .UserID = c.UserID, .Password = c.Password, .IntegratedSecurity = c.IntegratedSecurity}}
        End Function
    End Class

    Public Enum ExportFormatType
        NoFormat = 0
        PortableDocFormat = 5
        Text = 8
    End Enum

    Public Enum ExportDestinationType
        NoDestination = 0
        DiskFile = 1
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    ''' <summary>Taken and kept: the text export is always one page.</summary>
    Public Class TextFormatOptions
        Public Property LinesPerPage As Integer
        Public Property CharactersPerInch As Integer
    End Class

    Public Class ExportOptions
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportDestinationOptions As Object
        Public Property ExportFormatOptions As Object
        Public Property ExportFormatType As ExportFormatType

        Public Shared Function CreateTextFormatOptions() As TextFormatOptions
            Return New TextFormatOptions
        End Function
    End Class

End Namespace
