Namespace DSRecorder
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextMeasureForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlOutputText = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'pnlOutputText
        '
        Me.pnlOutputText.Location = New System.Drawing.Point(12, 12)
        Me.pnlOutputText.Name = "pnlOutputText"
        Me.pnlOutputText.Size = New System.Drawing.Size(200, 364)
        Me.pnlOutputText.TabIndex = 0
        '
        'TextMeasureForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(227, 439)
        Me.Controls.Add(Me.pnlOutputText)
        Me.Name = "TextMeasureForm"
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlOutputText As System.Windows.Forms.Panel
End Class
End Namespace
