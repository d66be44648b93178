Namespace RecordingManager
''' <summary>
''' Tells that the audio devices could not be used and offers the audio settings: OK goes to
''' them, Cancel does not.
''' </summary>
Public Class CheckAudioSettingsMsgBox
    Inherits Form

    Public Sub New(message As String)
        Dim messageLabel As New Label With {.Text = message, .AutoSize = False, .Dock = DockStyle.Fill, .Padding = New Padding(12)}
        Dim buttons As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom, .Height = 40}
        Dim cancel As New Button With {.Text = MessageHandler.modMessages.GetText(MessageHandler.Messages.msgTxtBtnCancel), .DialogResult = DialogResult.Cancel}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        buttons.Controls.AddRange(New Control() {cancel, ok})
        Controls.Add(messageLabel)
        Controls.Add(buttons)
        Me.Text = Globals.Globals.AppTitle
        AcceptButton = ok
        CancelButton = cancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(400, 150)
    End Sub
End Class
End Namespace
