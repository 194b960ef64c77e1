''' <summary>
''' Each Handles clause needs the matching WithEvents button name from the designer.
''' </summary>
Public Class Form1

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnDocumentoTransporte.Click

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles btnGenerarJsonDocumentoTransporte.Click

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles btnComunicacionSeries.Click

    End Sub
End Class
