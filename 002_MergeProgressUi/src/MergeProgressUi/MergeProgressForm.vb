' Shows a merge progress dialog that reports its outcome through DialogResult and asks for
' confirmation before the user cancels or closes it. The _closeAllowed flag decides the path:
' while it is True, Cancel, Escape and the close box prompt first, and a Yes answer aborts; once
' it is False, the dialog returns OK without asking. On Windows 2000 the progress bar becomes
' continuous and a timer cycles its value. Painting adds a black top line when a registry string
' contains a looked-up text.
Namespace MergeProgressUi
Friend Class MergeProgressForm
    Private _win2000FixEnabled As Boolean = False
    Private _counter2000 As Integer = 0
    Private _closeAllowed As Boolean = True
    Private _closingCanceled As Boolean = False

    ''' <summary>
    ''' The base background is painted first, so the border line is drawn on top of it rather than
    ''' covered.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If NeedsTopBorder() Then
            DrawTopBorder(e, 1, 1)
        End If
    End Sub

    Private Function NeedsTopBorder() As Boolean
        Return OsNameContains(j36cKVotx2DukOe8tUG.ResourceLookup.GDDczct0Cl(256))
    End Function

    ''' <summary>
    ''' Reads a string value from a subkey of HKLM through a late-bound Get on the key object,
    ''' closes the key, then does a case-sensitive substring test.
    ''' </summary>
    Private Function OsNameContains(ByVal text As String) As Boolean
        Dim valueText As String
        Dim key As Object = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(j36cKVotx2DukOe8tUG.ResourceLookup.GDDczct0Cl(280))
        ' Without the key (no such registry key on this system) no line is drawn.
        If key Is Nothing Then Return False
        valueText = DirectCast(CallByName(key, j36cKVotx2DukOe8tUG.ResourceLookup.GDDczct0Cl(372), CallType.Get, j36cKVotx2DukOe8tUG.ResourceLookup.GDDczct0Cl(392)), String)
        key.Close()
        Return valueText.Contains(text)
    End Function

    ''' <summary>
    ''' The line runs from (offset, offset) to the right client edge at y = offset. With the
    ''' defaults 1 and 1, it is a one-pixel black line at y = 1 starting at x = 1.
    ''' </summary>
    Private Sub DrawTopBorder(ByVal e As PaintEventArgs, Optional ByVal penWidth As Integer = 1, Optional ByVal offset As Integer = 1)
        Dim borderPen As New Pen(Color.Black)
        borderPen.Width = penWidth
        e.Graphics.DrawLine(borderPen, offset, offset, ClientSize.Width, offset)
        borderPen.Dispose()
    End Sub

    'Forces the parent form to wait till the process is completed.
    Public Sub New()
        InitializeComponent()
        'Windows 2000 Fix
        checkForWin2000()
    End Sub

    Public Function GetCanClose() As Boolean
        Return _closeAllowed
    End Function

    ''' <summary>
    ''' Setting DialogResult on a modally shown form closes it, so passing False ends the dialog
    ''' with OK. Load resets the flag to True.
    ''' </summary>
    Public Sub SetCanClose(ByVal value As Boolean)
        _closeAllowed = value
        If value = False Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' A Yes answer sets _closingCanceled so that the FormClosing raised by the Abort result skips
    ''' the second prompt.
    ''' </summary>
    Private Sub cancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        If _win2000FixEnabled Then
            'Disable the timer as we will disable the form
            tmrForWin2000.Enabled = False
        End If
        If GetCanClose() Then
            _closingCanceled = False

            If showMessage(CStr(14), Globals.Globals.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                _closingCanceled = True
                Me.DialogResult = DialogResult.Abort
            End If
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Escape follows the same path as the Cancel button.
    ''' </summary>
    Private Sub KeyPressedPreview(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            cancelClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub ThisInstance_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If _win2000FixEnabled Then
            enableTimer()
        End If
        SetCanClose(True)
    End Sub

    Private Sub tmrForWin2000_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrForWin2000.Tick
        ' The counter wraps after 100, so the bar shows 1 through 100 and then goes back to 1.
        If _counter2000 >= 100 Then
            _counter2000 = 0
        End If
        _counter2000 += 1
        pgbrMerging.Value = _counter2000
    End Sub

    Private Sub ThisInstance_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only user-initiated closes are intercepted. A No answer keeps the form open, and when
        ' closing is not allowed the form closes without a prompt.
        If e.CloseReason = CloseReason.UserClosing AndAlso Not _closingCanceled Then
            If _win2000FixEnabled Then
                'Disable the timer as we will disable the form
                tmrForWin2000.Enabled = False
            End If
            If GetCanClose() Then
                _closingCanceled = False
                If showMessage(CStr(14), Globals.Globals.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    Private Function showMessage(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        ' Any failure of the message box is logged and returns None. In cancelClick, None counts
        ' as not Yes, so nothing is aborted. In FormClosing, None is not No, so the close
        ' proceeds.
        Try
            If Not IsNothing(defaultButton) Then
                Return UtilityClasses.MessageBoxExLib.MessageBoxExWrapper.Show(Me, text, caption, buttons, icon, defaultButton)
            Else
                Return UtilityClasses.MessageBoxExLib.MessageBoxExWrapper.Show(Me, text, caption, buttons, icon)
            End If
        Catch ex As Exception
            Globals.GlobalIO.WriteLog(ex.ToString())
            Return DialogResult.None
        End Try
    End Function

    'Win2000 check and flag set method
    Private Sub checkForWin2000()
        ' Version 5.0 is Windows 2000. This runs from the constructor after InitializeComponent,
        ' so pgbrMerging already exists.
        If Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor = 0 Then
            pgbrMerging.Style = ProgressBarStyle.Continuous
            _win2000FixEnabled = True
        End If
    End Sub

    Private Sub enableTimer()
        ' A timer is created and started only when none exists. The counter restarts at 0 and
        ' ticks every 500 ms.
        If tmrForWin2000 Is Nothing Then
            tmrForWin2000 = New Timer()
            tmrForWin2000.Interval = 500
            _counter2000 = 0
            tmrForWin2000.Start()
        End If
    End Sub
End Class
End Namespace
