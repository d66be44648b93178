Imports DirectShowLib

Namespace DSRecorder
''' <summary>
''' Records the screen region, with the chosen audio devices when audio is on. The base adds the
''' sources; this class joins its capture graph builder to the graph and adds a Windows Media ASF
''' writer that takes the screen and the first audio device into the output file, configured with
''' the profile set through ASFProfileFromCustomFiles (the caller's choice for the format). With two audio devices the second one goes
''' to an audio file of its own, written with the profile set through ASFProfileFor2ndAudioDevice.
''' Each file goes into the output file list that OnRecordingStopped hands on.
''' </summary>
Public Class ScreenRecorder
    Inherits BaseRecorder

    ''' <summary>
    ''' Output name when the caller gives none (time segments); ReturnUniqueFileName numbers it.
    ''' </summary>
    Private Const DefaultName As String = "Recording"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns the base's failure as it is, or the first failing step of the writer. An exception,
    ''' such as a graph object that cannot be created without DirectShow, is logged and gives
    ''' E_FAIL, since callers take the result and catch nothing.
    ''' </summary>
    Public Overrides Function ConstructCaptureGraph() As Integer
        Try
            hr = MyBase.ConstructCaptureGraph()
            If hr < 0 Then Return hr

            hr = _captureGraphBuilder.SetFiltergraph(_graphBuilder)
            If hr < 0 Then Return hr

            _defaultFileName = ReturnUniqueFileName(DefaultName, If(_enableVideoCapturing, "wmv", "wma"))
            Dim outputFile As String = GetOutputFilename()
            Dim firstAudio As IBaseFilter = _audioCaptureFilter

            If _enableAudioCapturing AndAlso _audioCaptureDevices.Count = 2 Then
                ' The base keeps only the last device's filter; the first is found by the name it
                ' was added under.
                hr = _graphBuilder.FindFilterByName(_audioCaptureDevices(0), firstAudio)
                If hr < 0 Then Return hr

                _defaultAudioFileName = ReturnUniqueFileName(IO.Path.GetFileNameWithoutExtension(outputFile), "wma")
                hr = AddAsfWriter(_defaultAudioFileName, _prxPath2ndAudioDevice, Nothing, _audioCaptureFilter, Nothing)
                If hr < 0 Then Return hr
            End If

            Return AddAsfWriter(outputFile, _prxFilePath, If(_enableVideoCapturing, _videoCaptureFilter, Nothing), If(_enableAudioCapturing, firstAudio, Nothing), _audioVideoMuxer)
        Catch ex As Exception
            WriteLog("Exception while constructing capture graph " & ex.ToString)
            Return E_FAIL
        End Try
    End Function

    ''' <summary>
    ''' Adds an ASF writer for the file, applies the profile and connects the given sources to it;
    ''' the file then joins the output list.
    ''' </summary>
    Private Function AddAsfWriter(ByVal fileName As String, ByVal prxPath As String, ByVal videoSource As IBaseFilter, ByVal audioSource As IBaseFilter, ByRef writer As IBaseFilter) As Integer
        Dim sink As IFileSinkFilter = Nothing

        hr = _captureGraphBuilder.SetOutputFileName(MediaSubType.Asf, fileName, writer, sink)
        If hr < 0 Then Return hr

        hr = ConfigureAsfWriter(CType(writer, WindowsMediaLib.IConfigAsfWriter), prxPath)
        If hr < 0 Then Return hr

        If videoSource IsNot Nothing Then
            hr = _captureGraphBuilder.RenderStream(Nothing, MediaType.Video, videoSource, Nothing, writer)
            If hr < 0 Then Return hr
        End If

        If audioSource IsNot Nothing Then
            hr = _captureGraphBuilder.RenderStream(Nothing, MediaType.Audio, audioSource, Nothing, writer)
            If hr < 0 Then Return hr
        End If

        AddOutputFileToList(fileName)
        Return 0
    End Function
End Class
End Namespace
