' STAND-IN for the Crystal Reports runtime, not the real one: the report-definition objects that
' Impresion.LoadContainerSubreport uses to put a subreport into a container report.

Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.ReportAppServer

    Public Class ReportClientDocumentWrapper
        Public ReadOnly Property ReportDefController As ReportDefController
        Public ReadOnly Property SubreportController As SubreportController

        Friend Sub New(report As ReportDocument)
            ReportDefController = New ReportDefController(report)
            SubreportController = New SubreportController(report)
        End Sub
    End Class

    Public Class ReportDefController
        Public ReadOnly Property ReportDefinition As ReportDefinition

        Friend Sub New(report As ReportDocument)
            ReportDefinition = New ReportDefinition(report)
        End Sub
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property DetailArea As Area

        Friend Sub New(report As ReportDocument)
            DetailArea = New Area(report)
        End Sub
    End Class

    Public Class Area
        Private ReadOnly _report As ReportDocument

        Friend Sub New(report As ReportDocument)
            _report = report
        End Sub

        ''' <summary>The sections the report file declares.</summary>
        Public ReadOnly Property Sections As List(Of ReportDefModel.Section)
            Get
                Return _report.Sections
            End Get
        End Property
    End Class

    Public Class SubreportController
        Private ReadOnly _report As ReportDocument

        Friend Sub New(report As ReportDocument)
            _report = report
        End Sub

        ''' <summary>Loads the report file as a subreport named name, placed in section.</summary>
        Public Sub ImportSubreport(name As String, reportFile As String, section As ReportDefModel.Section)
            ' ImportSubreport returns nothing in this stub, while the library's method returns the
            ' imported SubreportClientDocument.
            Dim subreport As New ReportDocument(name)
            subreport.Load(reportFile)
            subreport.Section = section.Name
            _report.Subreports.Add(subreport)
        End Sub

        ''' <summary>
        ''' Gives the subreport as a ReportDocument in this stub, while the library's GetSubreport
        ''' returns a SubreportClientDocument; an unknown name throws ArgumentException here.
        ''' </summary>
        Public Function GetSubreport(name As String) As ReportDocument
            Dim subreport = _report.Subreports.Find(Function(s) s.Name = name)
            If subreport Is Nothing Then Throw New ArgumentException("Subinforme no encontrado: " & name)
            Return subreport
        End Function

        Public Sub SetSubreportLinks(name As String, links As ReportDefModel.SubreportLinks)
            Dim subreport = GetSubreport(name)
            subreport.Links.Clear()
            subreport.Links.AddRange(links)
        End Sub
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.ReportDefModel

    Public Class Section
        Public Property Name As String
    End Class

    Public Class SubreportLink
        Public Property LinkedParameterName As String
        Public Property MainReportFieldName As String
        Public Property SubreportFieldName As String
    End Class

    Public Class SubreportLinks
        Inherits List(Of SubreportLink)
    End Class

End Namespace
