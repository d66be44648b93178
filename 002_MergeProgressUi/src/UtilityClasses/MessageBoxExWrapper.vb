Namespace UtilityClasses.MessageBoxExLib
''' <summary>
''' Shows the program's message boxes. The box runs on its owner's thread; without a window
''' (Globals.appInHiddenMode) nothing is shown and the default button is the answer.
''' </summary>
Public Class MessageBoxExWrapper
    Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon,
                                Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Dim ownerControl As Control = TryCast(owner, Control)
        If ownerControl IsNot Nothing AndAlso ownerControl.InvokeRequired Then
            Return CType(ownerControl.Invoke(New Func(Of DialogResult)(Function() Show(owner, text, caption, buttons, icon, defaultButton))), DialogResult)
        End If
        Globals.GlobalIO.WriteLog(caption & ": " & text)
        If Globals.Globals.appInHiddenMode Then
            Return DefaultAnswer(buttons, defaultButton)
        End If
        ' A handle that is no window of this program (as the recording controller's before
        ' SetWindowHandle) owns nothing.
        If owner IsNot Nothing AndAlso Control.FromHandle(owner.Handle) Is Nothing Then owner = Nothing
        Return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton)
    End Function

    Private Shared Function DefaultAnswer(buttons As MessageBoxButtons, defaultButton As MessageBoxDefaultButton) As DialogResult
        Dim answers() As DialogResult
        Select Case buttons
            Case MessageBoxButtons.OKCancel
                answers = {DialogResult.OK, DialogResult.Cancel}
            Case MessageBoxButtons.AbortRetryIgnore
                answers = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
            Case MessageBoxButtons.YesNoCancel
                answers = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
            Case MessageBoxButtons.YesNo
                answers = {DialogResult.Yes, DialogResult.No}
            Case MessageBoxButtons.RetryCancel
                answers = {DialogResult.Retry, DialogResult.Cancel}
            Case Else
                answers = {DialogResult.OK}
        End Select
        Dim index As Integer = CInt(defaultButton) \ CInt(MessageBoxDefaultButton.Button2)
        Return answers(Math.Min(index, answers.Length - 1))
    End Function
End Class
End Namespace
