' STAND-IN for the Crystal Reports runtime, not the real one: the viewer control shows the lines
' of its ReportSource as text, with the parameter values of its ParameterFieldInfo.

Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.Windows.Forms

    Public Enum ToolPanelViewType
        None = 0
        GroupTree = 1
        ParameterPanel = 2
    End Enum

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly _page As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
            .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Drawing.Font(Drawing.FontFamily.GenericMonospace, 9)}
        Private _reportSource As Object
        Private _parameterFieldInfo As New ParameterFields

        Public Property ActiveViewIndex As Integer = -1
        Public Property ShowCloseButton As Boolean = True
        Public Property ShowRefreshButton As Boolean = True
        Public Property ToolPanelView As ToolPanelViewType = ToolPanelViewType.GroupTree
        Public Property ViewTimeSelectionFormula As String = ""

        Public Sub New()
            Controls.Add(_page)
        End Sub

        ''' <summary>
        ''' The report shown. Its parameters become the viewer's ParameterFieldInfo: fields over the
        ''' same definitions (a prompt changed here is the report's too), each with its own values.
        ''' </summary>
        Public Property ReportSource As Object
            Get
                Return _reportSource
            End Get
            Set(value As Object)
                _reportSource = value
                _parameterFieldInfo = New ParameterFields
                Dim report = TryCast(value, ReportDocument)
                If report IsNot Nothing Then _parameterFieldInfo.AddRange(report.ParameterFields.Select(Function(p) p.CopyForViewer()))
                If Visible Then ShowReport()
            End Set
        End Property

        Public ReadOnly Property ParameterFieldInfo As ParameterFields
            Get
                Return _parameterFieldInfo
            End Get
        End Property

        Private Sub ShowReport()
            Dim report = TryCast(_reportSource, ReportDocument)
            _page.Text = If(report Is Nothing, "", String.Join(vbCrLf, report.Lines(_parameterFieldInfo)))
        End Sub

        ''' <summary>Shows the report again when the viewer appears, with the values given since.</summary>
        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            If Visible Then ShowReport()
            MyBase.OnVisibleChanged(e)
        End Sub
    End Class

End Namespace
