''' <summary>
''' Shows a message and, when an exception is given, its details, with an OK button.
''' </summary>
Public Class frmDialog

    Public Sub New(ByVal ex As Exception)
        Me.New(ex.Message, ex)
    End Sub

    ''' <summary>
    ''' ex may be Nothing; then only the message is shown.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal ex As Exception)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        lblMensaje.Text = message
        If ex Is Nothing Then
            txtDetalle.Visible = False
            Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, Me.ClientSize.Height - txtDetalle.Height - 8)
        Else
            txtDetalle.Text = ex.ToString()
        End If

    End Sub

End Class
