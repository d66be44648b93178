Namespace MergeProgressUi
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class ProgressForm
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

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProgressForm))
            Me.pgbrMerging = New System.Windows.Forms.ProgressBar()
            Me.lblWaitMessage = New System.Windows.Forms.Label()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.lblPercentCompleted = New System.Windows.Forms.Label()
            Me.SuspendLayout()
            '
            'pgbrMerging
            '
            resources.ApplyResources(Me.pgbrMerging, "pgbrMerging")
            Me.pgbrMerging.Name = "pgbrMerging"
            Me.pgbrMerging.Step = 1
            '
            'lblWaitMessage
            '
            Me.lblWaitMessage.AutoEllipsis = True
            resources.ApplyResources(Me.lblWaitMessage, "lblWaitMessage")
            Me.lblWaitMessage.Name = "lblWaitMessage"
            '
            'btnCancel
            '
            resources.ApplyResources(Me.btnCancel, "btnCancel")
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'lblPercentCompleted
            '
            resources.ApplyResources(Me.lblPercentCompleted, "lblPercentCompleted")
            Me.lblPercentCompleted.Name = "lblPercentCompleted"
            '
            'ProgressForm
            '
            resources.ApplyResources(Me, "$this")
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.lblPercentCompleted)
            Me.Controls.Add(Me.btnCancel)
            Me.Controls.Add(Me.lblWaitMessage)
            Me.Controls.Add(Me.pgbrMerging)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ProgressForm"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents pgbrMerging As System.Windows.Forms.ProgressBar
        Public WithEvents lblWaitMessage As System.Windows.Forms.Label
        Friend WithEvents btnCancel As System.Windows.Forms.Button
        Friend WithEvents lblPercentCompleted As System.Windows.Forms.Label
    End Class
End Namespace
