Namespace MessageHandler
''' <summary>
''' The program's messages. Their texts are in Texts.resx under the same names.
''' </summary>
Public Enum Messages
    IDS_Common_Error
    IDS_ElapsedTime
    IDS_MainWindow_CheckAudioDeviceAvailability
    IDS_MainWindow_ErrorMessageInBuildRecordingGraph
    IDS_MainWindow_ErrorMsgForAudioRecordingWithNoAudioDeviceSelection
    IDS_MainWindow_MicrophoneNotFoundByAudioRecorder
    IDS_MainWindow_StickyNoteHelpText
    IDS_MainWindow_TryItOutHelpText
    IDS_ProviderOptionsInvalidLocation
    IDS_WorkingFolderMsg
    msgCaptionClosing
    msgCaptionRecovery
    msgCloseMergingFileCaption
    msgCloseMergingFileMessage
    msgClosingWaitMessage
    msgErrorOcurredDuringMergeProcessMessage
    msgTxtBtnCancel
    msgWaitMergingFileCaption
    msgWaitMergingFileMessage
    msgWaitRecoveringFileMessage
End Enum

Public Module modMessages
    Private ReadOnly _texts As New System.Resources.ResourceManager("MessageHandler.Texts", GetType(Messages).Assembly)

    ''' <summary>
    ''' The message's text in the user's language, with {0} to {4} replaced by the arguments; an
    ''' empty string when the catalog has no text for it.
    ''' </summary>
    Public Function GetText(message As Messages, Optional arg0 As String = "", Optional arg1 As String = "", Optional arg2 As String = "",
                            Optional arg3 As String = "", Optional arg4 As String = "") As String
        Dim text As String = _texts.GetString(message.ToString())
        If text Is Nothing Then Return String.Empty
        Return String.Format(text, arg0, arg1, arg2, arg3, arg4)
    End Function
End Module
End Namespace
