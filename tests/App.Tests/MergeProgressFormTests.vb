' Checks that the merge progress form stays modal until the caller allows closing, and that Cancel
' asks first. Delayed actions come from timers on the test's thread, so they run inside
' ShowDialog's message loop, and the queued answers are used in order by each prompt.
Imports System.Windows.Forms
Imports MergeProgressUi

Public Class MergeProgressFormTests
    <Fact>
    Public Sub ShownModalUntilTheCallerClearsCanClose()
        Using form As New MergeProgressForm()
            ' After 300 ms, SetCanClose(False) is expected to end the modal loop with OK.
            DialogAnswers.Later(300, Sub() form.SetCanClose(False))
            Assert.Equal(DialogResult.OK, form.ShowDialog())
        End Using
    End Sub

    <Fact>
    Public Sub CancelAsksAndAbortsOnYes()
        ' No goes to the first Cancel prompt and Yes to the second.
        Using answers As New DialogAnswers(DialogResult.No, DialogResult.Yes)
            Dim openAfterNo As Boolean
            Using form As New MergeProgressForm()
                DialogAnswers.Later(300, Sub() form.btnCancel.PerformClick())
                DialogAnswers.Later(1500, Sub()
                                              ' Read before the second click, so it shows whether
                                              ' the form survived the No answer.
                                              openAfterNo = form.Visible
                                              form.btnCancel.PerformClick()
                                          End Sub)
                Assert.Equal(DialogResult.Abort, form.ShowDialog())
            End Using
            Assert.True(openAfterNo)
            ' The prompt's text is the number 14 as the form has it.
            Assert.Equal({"14", "14"}, answers.Shown)
        End Using
    End Sub
End Class
