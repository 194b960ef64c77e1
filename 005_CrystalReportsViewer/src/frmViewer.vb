''' <summary>
''' Form with only a designer-initialised constructor.
''' </summary>
Public Class frmViewer

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
