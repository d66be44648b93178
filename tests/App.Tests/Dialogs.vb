Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Answers the message boxes and dialogs that come up while a test shows a form, from a timer on
''' the test's thread, in the order given; keeps the text of each.
''' </summary>
Friend Class DialogAnswers
    Implements IDisposable

    Friend ReadOnly Shown As New List(Of String)
    Private ReadOnly _answers As Queue(Of DialogResult)
    Private WithEvents _timer As New Timer With {.Interval = 100}

    Friend Sub New(ParamArray answers() As DialogResult)
        _answers = New Queue(Of DialogResult)(answers)
        _timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs) Handles _timer.Tick
        For Each dialog As Form In Application.OpenForms
            Dim name As String = dialog.GetType().Name
            If (name <> "MessageBoxForm" AndAlso name <> "CheckAudioSettingsMsgBox") OrElse Not dialog.Visible OrElse _answers.Count = 0 Then Continue For
            Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Shown.Add(If(text IsNot Nothing, CStr(text.GetValue(dialog)), dialog.Controls(0).Text))
            dialog.DialogResult = _answers.Dequeue()
            Exit For
        Next
    End Sub

    Friend Shared Sub Later(milliseconds As Integer, action As Action)
        Dim once As New Timer With {.Interval = milliseconds}
        AddHandler once.Tick, Sub()
                                  once.Stop()
                                  once.Dispose()
                                  action()
                              End Sub
        once.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
