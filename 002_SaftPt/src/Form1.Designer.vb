<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnDocumentoTransporte = New System.Windows.Forms.Button()
        Me.btnGenerarJsonDocumentoTransporte = New System.Windows.Forms.Button()
        Me.btnComunicacionSeries = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnDocumentoTransporte
        '
        Me.btnDocumentoTransporte.Location = New System.Drawing.Point(12, 28)
        Me.btnDocumentoTransporte.Name = "btnDocumentoTransporte"
        Me.btnDocumentoTransporte.Size = New System.Drawing.Size(170, 23)
        Me.btnDocumentoTransporte.TabIndex = 0
        Me.btnDocumentoTransporte.Text = "Envio documento transporte"
        Me.btnDocumentoTransporte.UseVisualStyleBackColor = True
        '
        'btnGenerarJsonDocumentoTransporte
        '
        Me.btnGenerarJsonDocumentoTransporte.Location = New System.Drawing.Point(198, 28)
        Me.btnGenerarJsonDocumentoTransporte.Name = "btnGenerarJsonDocumentoTransporte"
        Me.btnGenerarJsonDocumentoTransporte.Size = New System.Drawing.Size(126, 23)
        Me.btnGenerarJsonDocumentoTransporte.TabIndex = 1
        Me.btnGenerarJsonDocumentoTransporte.Text = "Generar JSON ejemplo"
        Me.btnGenerarJsonDocumentoTransporte.UseVisualStyleBackColor = True
        '
        'btnComunicacionSeries
        '
        Me.btnComunicacionSeries.Location = New System.Drawing.Point(12, 57)
        Me.btnComunicacionSeries.Name = "btnComunicacionSeries"
        Me.btnComunicacionSeries.Size = New System.Drawing.Size(170, 23)
        Me.btnComunicacionSeries.TabIndex = 2
        Me.btnComunicacionSeries.Text = "Envio comunicación series"
        Me.btnComunicacionSeries.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(537, 262)
        Me.Controls.Add(Me.btnComunicacionSeries)
        Me.Controls.Add(Me.btnGenerarJsonDocumentoTransporte)
        Me.Controls.Add(Me.btnDocumentoTransporte)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnDocumentoTransporte As Button
    Friend WithEvents btnGenerarJsonDocumentoTransporte As Button
    Friend WithEvents btnComunicacionSeries As Button
End Class
