Imports DSRecorder
Imports ProfileManager
Imports Globals
Imports AudioTunningWizard
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports j36cKVotx2DukOe8tUG

Namespace RecorderControl
''' <summary>
''' Owns one DSRecorder per StartRecording. Implements IWin32Window so message boxes are owned by
''' the window passed to SetWindowHandle; Handle is zero until then.
''' </summary>
Friend Class RecordingController
    Implements IDisposable, IWin32Window

#Region "VARIABLE DECLARATION"

    ''' <summary>
    ''' RetrieveCaptureRecordingType replaces this on each StartRecording. Members that use it
    ''' without a check need StartRecording to have run first.
    ''' </summary>
    Private WithEvents _dsRecorder As DSRecorder.BaseRecorder

    ' Holds the reference of the Device Enumerator
    Private WithEvents _objDeviceEnumerator As DeviceEnumerator

    ' Object of profile manager
    Private WithEvents profMgr As ProfileManager.GenerateProfile

    ''' <summary>
    ''' Used only by RenderAudioGraph and kept apart from _dsRecorder.
    ''' </summary>
    Private newVoiceRecorder As DSRecorder.VoiceRecorder = Nothing

    ' FLAG: IsScreenRecording
    Private _isScreenRecording As Boolean

    ' Flag to determine whether we need to record audio or not
    Private _isAudioRecordingSelected As Boolean
    Private _isRecordingStarted As Boolean
    Private _hasRecordingPaused As Boolean
    Private _isFullScreeRecording As Boolean

    'Path where recording will be stored
    Private _storagePath As String

    'Temporary folder path
    Private _tempFolder As String

    'Last generated profile
    Private _generatedProfile As String

    'width of region to capture
    Private _widthCapture As Integer

    'height of region to capture
    Private _heightCapture As Integer

    ''' <summary>
    ''' Base name for output files; GetName adds a counter when the name is taken.
    ''' </summary>
    Private ReadOnly FOLDER_NAME As String = ResourceLookup.GDDczct0Cl(3290)

    'Extension of the output file
    Private _outputExtension As String

    ''' <summary>
    ''' Saved before Vista so RestoreMicrophoneLine can reselect the default capture line.
    ''' </summary>
    Private _microphoneName As String
    Private _microphoneGUID As String

    '****** Audio Recording
    'Object of audio class
    Private volController As VolumeController = New VolumeController()

    ''' <summary>
    ''' Open from CreateTmpFile until CloseFile or CleanupRecordingFolder.
    ''' </summary>
    Private fs As FileStream

    'Holds recording region
    Private screenRegion As Rectangle

    ' FLAG: Operating system is Vista or later
    Private _isVistaOrLater As Boolean

    Private _isTrailVersion As Boolean

    ' Result of the last recorder operation
    Private _hr As Integer

    ' Holding recording type
    Private _recordingType As RecordingManager.RecordingType = RecordingManager.RecordingType.NORMAL_RECORDING

    ' Public property for WMV object 
    Public _wmvProfile As ProfileManager.WMV

    ' Public property for AVI object 
    Public _aviProfile As ProfileManager.AVI

    ''' <summary>
    ''' Set by GetCustomAudioFileNames and never cleared in this class.
    ''' </summary>
    Private _measureRecommendedSettings As Boolean = False

    ' window Handle (primary control for recording, show preview console and set cursor to windows)
    Private _windowHandle As IntPtr

    ' Custom Cursor Handle
    Private _customCursorHandle As IntPtr

    ''' <summary>
    ''' Makes the first profile build in this object's life call CreateProfile twice.
    ''' </summary>
    Private _isInitialCalled As Boolean

#End Region

#Region "DLL CONSTANT DECLARATION"
    <DllImport("user32.dll")> _
    Public Shared Function GetCursor() As IntPtr

    End Function

    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function LoadImage(ByVal hInst As IntPtr, ByVal name As String, ByVal type As UInteger, ByVal cx As Integer, ByVal cy As Integer, ByVal fuLoad As UInteger) As IntPtr

    End Function
#End Region

#Region "PUBLIC EVENT DECLARATION/DEFINATION"

    ' Raised when the recording is started
    Public Delegate Sub RecordingStartedHandler(fileName As String)
    Public Event RecordingStarted As RecordingStartedHandler

    ' Raised when the recording is paused
    Public Delegate Sub RecordingPausedHandler()
    Public Event RecordingPaused As RecordingPausedHandler

    ' Raised when the recording is stopped
    Public Delegate Sub RecordingStoppedHandler(fileNameList As List(Of String), recordingCompleted As Boolean, status As Boolean)
    Public Event RecordingStopped As RecordingStoppedHandler

    ' Raised when the recording is RESUMED
    Public Delegate Sub RecordingResumedHandler()
    Public Event RecordingResumed As RecordingResumedHandler

    ' Raised when we cancel the recording
    Public Delegate Sub RecordingCancelledHandler(fileNameList As List(Of String))
    Public Event RecordingCancelled As RecordingCancelledHandler

    ' Raised when the application window should change its state
    Public Delegate Sub WindowStateHandler(state As FormWindowState)
    Public Event WindowState As WindowStateHandler

    Public Delegate Sub ProfileGeneratedHandler(prxFile As String)
    ''' <summary>
    ''' Raised with each profile built on the success path. The path may be empty.
    ''' </summary>
    Public Event ProfileGenerated As ProfileGeneratedHandler

    Public Delegate Sub RecordingStateHandler(stateToShow As RecordingManager.RecordingCounter.RecordingState)
    Public Event RecordingState As RecordingStateHandler

    ' Raised when the recorded audio device is no longer available
    Public Delegate Sub AudioDeviceChangedHandler()
    Public Event AudioDeviceChanged As AudioDeviceChangedHandler

    ' Raised when the user confirms the audio settings message
    Public Delegate Sub AudioSettingsConfirmedHandler()
    Public Event AudioSettingsConfirmed As AudioSettingsConfirmedHandler

    ' raised whenever the screen recording is going for some maintenance work i.e merging/writing to disk 
    Public Delegate Sub ScreenMonitoringStartedHandler()
    Public Event ScreenMonitoringStarted As ScreenMonitoringStartedHandler

    Public Delegate Sub ScreenMonitoringStoppedHandler()
    Public Event ScreenMonitoringStopped As ScreenMonitoringStoppedHandler

    ' Raised before the recording is started
    Public Delegate Sub RecordingPreparedHandler()

#End Region

    Public Sub New(ByVal region As Rectangle, ByVal isTrailVersion As Boolean)
        ' The region is trimmed to an even size, and the Vista flag is cached before anything
        ' reads it.
        setScreenRegion(region)

        IsVistaOrLater()

        _isTrailVersion = isTrailVersion
    End Sub

#Region "Properties"

#Region "PUBLIC PROPERTIES"
    ' Property to get the window Handle
    Public ReadOnly Property Handle As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _windowHandle
        End Get
    End Property
#End Region

#Region "Internal PROPERTIES"
    ' property to get value indicating whether directshow control is screen for not
    Friend Function IsScreenRecording() As Boolean
        Return _isScreenRecording
    End Function

    ' property for retrieving whether audio recording is selected or not
    Friend Function IsAudioEnabled() As Boolean
        Return _isAudioRecordingSelected
    End Function
#End Region

#Region "PRIVATE PROPERTIES"

    ' FLAG:Is Recording started
    Private Property IsRecordingStarted As Boolean
        Get
            Return _isRecordingStarted
        End Get
        Set(ByVal status As Boolean)
            _isRecordingStarted = status

            ' Starting always clears the paused flag, so a new recording never begins paused.
            If (status) Then
                IsRecordingPaused = False
            End If
        End Set
    End Property

    ' Flag: Identify Whether the Recording is Paused
    Private Property IsRecordingPaused As Boolean
        Get
            Return _hasRecordingPaused
        End Get
        Set(ByVal status As Boolean)
            _hasRecordingPaused = status
        End Set
    End Property

#End Region

#Region "PUBLIC FUNCTION : PROPERTIES"

    ' used to set and retrieve the storage path
    Public Function GetStoragePath() As String
        Return _storagePath
    End Function

    Public Sub SetStoragePath(value As String)
        _storagePath = value
    End Sub

    ' Property to get and set output extension
    Public Function GetOutputExtension() As String
        Return _outputExtension
    End Function

    Public Sub SetOutputExtension(value As String)
        _outputExtension = value
    End Sub

    ' Property to get and set temporary Folder
    Public Function GetTempFolder() As String
        Return _tempFolder
    End Function

    Public Sub SetTempFolder(value As String)
        _tempFolder = value
    End Sub

    ' Property to get and set Recording Type
    Public Function GetRecordingType() As RecordingManager.RecordingType
        Return _recordingType
    End Function

    Public Sub SetRecordingType(value As RecordingManager.RecordingType)
        _recordingType = value
    End Sub

    ' Property to get the last generated profile
    Public Function GetGeneratedProfile() As String
        Return _generatedProfile
    End Function
#End Region

    ' used to set the window Handle upon which preview console will be rendered
    Public Sub SetWindowHandle(value As IntPtr)
        _windowHandle = value
    End Sub

#End Region

#Region "PRIVATE FUNCTIONS"

#Region "Construct Recorder for Recording"
    ''' <summary>
    ''' Create recorder for recording
    ''' </summary>
    ''' <remarks>
    ''' This function identifies the recording type from the recording settings
    '''</remarks>
    Private Function RetrieveCaptureRecordingType() As Integer
        ' A new recorder is created on every call, replacing the previous one, which is disposed
        ' first. Video takes precedence: RecordVideo = 1 always gives a ScreenRecorder, and
        ' RecordAudio only sets the audio flag. Audio alone gives a VoiceRecorder. The result is 0,
        ' or -1 when neither is selected.
        Dim hr As Integer = -1

        WriteLog(ResourceLookup.GDDczct0Cl(3306))
        If _dsRecorder IsNot Nothing Then
            _dsRecorder.Dispose()
        End If
        If (objSettingsStructure.objRecordingSettings.RecordAudio = 1 AndAlso objSettingsStructure.objRecordingSettings.RecordVideo = 1) Then 'record Audio and Video both
            _dsRecorder = (New DSRecorder.ScreenRecorder())
            _isScreenRecording = True
            _isAudioRecordingSelected = True
            hr = 0
        ElseIf (objSettingsStructure.objRecordingSettings.RecordVideo = 1) Then 'record only video
            _dsRecorder = (New DSRecorder.ScreenRecorder())
            _isScreenRecording = True
            _isAudioRecordingSelected = False
            hr = 0
        ElseIf (objSettingsStructure.objRecordingSettings.RecordAudio = 1 AndAlso objSettingsStructure.objRecordingSettings.RecordVideo = 0) Then 'record only audio
            _dsRecorder = (New DSRecorder.VoiceRecorder())
            _isAudioRecordingSelected = True
            _isScreenRecording = False
            hr = 0
        Else 'not valid selection
            _isAudioRecordingSelected = False
            _isScreenRecording = False
            WriteLog(ResourceLookup.GDDczct0Cl(3356))
            hr = -1
        End If

        _dsRecorder.IsTrailVersion = Not _isTrailVersion

        WriteLog(ResourceLookup.GDDczct0Cl(3486))
        Return hr
    End Function
#End Region

#Region "Set Screen Region to be capture"
    ''' <summary>
    ''' Set Screen Region to be captured
    ''' </summary>
    ''' <remarks>
    ''' Width and height are reduced to even values
    '''</remarks>
    Private Sub setScreenRegion(ByVal region As Rectangle)
        ' An odd size loses one pixel so width and height are always even, e.g. 1365 x 767 becomes
        ' 1364 x 766. X and Y are kept, and profiles are built from the trimmed values.
        _widthCapture = region.Width
        _heightCapture = region.Height

        If _widthCapture Mod 2 <> 0 Then
            _widthCapture = _widthCapture - 1
        End If

        If _heightCapture Mod 2 <> 0 Then
            _heightCapture = _heightCapture - 1
        End If

        screenRegion.X = region.X
        screenRegion.Y = region.Y
        screenRegion.Width = _widthCapture
        screenRegion.Height = _heightCapture

    End Sub
#End Region

    ''' <summary>
    ''' Raised once the capture graph and audio graph are ready, just before the recorder starts.
    ''' </summary>
    Public Event RecordingPrepared As RecordingPreparedHandler

#Region "Start Recording"
    ''' <summary>
    ''' Start Recording
    ''' </summary>
    ''' <remarks>
    ''' This function start the DSRecorder
    '''</remarks>
    Public Function StartRecording() As Integer
        ' Steps run in a fixed order, and the first negative result is returned as is. The
        ' recorder object must exist before any settings are pushed into it, and the capture graph
        ' is built only after every setting is in place.
        _hr = RetrieveCaptureRecordingType()
        If _hr < 0 Then
            Return _hr
        End If

        _hr = InitializeInitialVariables()
        If _hr < 0 Then
            Return _hr
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(3550))
        _hr = _dsRecorder.ConstructCaptureGraph()
        WriteLog(ResourceLookup.GDDczct0Cl(3614) & _hr.ToString())

        Dim message As String
        ' On failure the window is restored, and the message points to the audio devices when
        ' audio was requested. Command-line and hidden modes show nothing.
        If _hr < 0 Then
            RaiseEvent WindowState(FormWindowState.Maximized)
            If (IsAudioEnabled()) Then
                message = MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_CheckAudioDeviceAvailability)
            Else
                message = MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_ErrorMessageInBuildRecordingGraph)
            End If

            If (Not appReceivedCmdLineParameters AndAlso Not appInHiddenMode) Then
                ShowMessage(message, Globals.Globals.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If

            Return _hr
        End If
        ' The window is minimized only after the graph is built.
        RaiseEvent WindowState(FormWindowState.Minimized)
        RaiseEvent RecordingState(RecordingManager.RecordingCounter.RecordingState.StartRecording)
        WriteLog(ResourceLookup.GDDczct0Cl(3706))

        ' RenderAudioGraph overwrites _hr, so the start result must be assigned after this call.
        ' It also has to run after the graph is built and before the recorder starts.
        RenderAudioGraph(True)

        RaiseEvent RecordingPrepared()

        ' With the speaker selected and no default playback device, starting is refused with
        ' E_FAIL. A microphone-only selection always passes this check.
        If (IsPlaybackDeviceAvailable()) Then

            'Start Recording
            _hr = _dsRecorder.StartRecording()
        Else
            ' E_FAIL
            _hr = -2147467259
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(3776) & _hr.ToString())

        ' A failed start maximizes the window and, with audio on, offers the audio-settings
        ' dialog.
        If _hr < 0 Then
            RaiseEvent WindowState(FormWindowState.Maximized)
            DisplayAudioDeviceDisabledMessage()
        End If

        Return _hr
    End Function

    ''' <summary>
    ''' Returns False only when the speaker is selected and the default playback device equals an
    ''' empty AudioDeviceInfo. Every other case returns True.
    ''' </summary>
    Private Shared Function IsPlaybackDeviceAvailable() As Boolean
        Dim objdevEnumerator As DeviceEnumerator
        Dim emptyAudioDeviceInfo As New AudioDeviceInfo

        ' Do not perform this check for speaker device
        If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then

            objdevEnumerator = New DeviceEnumerator()

            If Not (objdevEnumerator.RetrieveDefaultPlaybackDevice() = emptyAudioDeviceInfo) Then

                ' default device is there
                Return True
            Else

                ' default device has been removed 
                Return False
            End If
        Else

            ' Skips this function if microphone is selected
            Return True
        End If
    End Function

    ''' <summary>
    ''' With audio on, AudioSettingsConfirmed is raised only when the dialog returns OK. With audio
    ''' off a plain error is shown. Command-line and hidden modes show nothing.
    ''' </summary>
    Private Sub DisplayAudioDeviceDisabledMessage()

        ' Variable declaration 
        Dim message As String
        If (IsAudioEnabled()) Then
            ' Only Audio should be stopped if Audio recording is selected

            ' Check whether we do not show this message while recording from command line
            If (Not appReceivedCmdLineParameters AndAlso Not appInHiddenMode) Then

                ' Intiate message box for enabling Audio recording
                If (DisplayCheckAudioSettingsMsgbox() = Windows.Forms.DialogResult.OK) Then

                    RaiseEvent AudioSettingsConfirmed()
                End If
            End If
        Else
            ' Check whether we do not show this message while recording from command line
            If (Not appReceivedCmdLineParameters AndAlso Not appInHiddenMode) Then
                message = MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_ErrorMessageInBuildRecordingGraph)
                ShowMessage(message, Globals.Globals.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If

        End If
    End Sub

    Private Shared Function DisplayCheckAudioSettingsMsgbox() As DialogResult

        ' Variable Declaration
        Dim messageText = MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_CheckAudioDeviceAvailability)

        ' Create an Invocation Message box that will handle the event
        Dim objMsg As New RecordingManager.CheckAudioSettingsMsgBox(messageText)
        Return objMsg.ShowDialog()
    End Function
#End Region

#Region "Stop Recording"
    ''' <summary>
    ''' Stop Recording
    ''' </summary>
    ''' <remarks>
    ''' This function stops the capture recording
    '''</remarks>
    Public Function StopRecording() As Integer
        ' Returns 0 when no recorder exists yet.
        Dim hr As Integer = Nothing
        Try
            If (Not _dsRecorder Is Nothing) Then
                hr = _dsRecorder.StopRecording(True)
            End If
        Finally
        End Try
        Return hr
    End Function
#End Region

#Region "Start Render Effects"
    ''' <summary>
    ''' Render Effects
    ''' </summary>
    ''' <remarks>
    ''' This function start rendering effects 
    '''</remarks>
    Public Sub UpdateRecordingEffects(isTextOverlays As Boolean, isElapasedtime As Boolean, isDateAndTime As Boolean)

        ' Nothing happens before the first StartRecording has created the recorder.
        If Not IsNothing(_dsRecorder) Then

            'enables mouse effects
            SetMouseEffectDetail()

            _dsRecorder.ChangeRecordingEffectsSettings(isTextOverlays, isElapasedtime, isDateAndTime)

        End If
    End Sub
#End Region

#Region "Pause Recording"
    ''' <summary>
    ''' Pause Recording
    ''' </summary>
    ''' <remarks>
    ''' This function pauses the capture recording
    '''</remarks>
    Public Function PauseRecording() As Integer
        Dim hr As Integer

        Try
            If (Not _dsRecorder Is Nothing) Then

                hr = _dsRecorder.PauseRecording()
                Thread.Sleep(200)
            End If
        Finally
        End Try
        Return hr

    End Function
#End Region

#Region "Resume Recording"
    ''' <summary>
    ''' Resume Recording
    ''' </summary>
    ''' <remarks>
    ''' This function resume the capture recording
    '''</remarks>
    Public Function ResumeRecording() As Integer
        Dim hr As Integer

        ' The audio graph is rendered and the window minimized before resuming. Returns 0 when no
        ' recorder exists.
        If Not _dsRecorder Is Nothing Then

            RenderAudioGraph(True)
            RaiseEvent WindowState(FormWindowState.Minimized)
            Return _dsRecorder.ResumeRecording()
        End If

        Return hr
    End Function
#End Region

#Region "Cancel Recording"
    ''' <summary>
    ''' Cancel Recording
    ''' </summary>
    ''' <remarks>
    ''' This function cancels the  recording
    '''</remarks>
    Public Function CancelRecording() As Integer
        Return _dsRecorder.CancelRecording()
    End Function
#End Region

#Region "Initialize Variables"
    ''' <summary>
    ''' Order matters here. SetVideoFormat sets the output extension that InitializeOutputFile uses
    ''' for the file name. SetupAudioInputDevice may switch audio off, so device notifications are
    ''' registered only after it. The first negative result stops the sequence, and the text-overlay
    ''' result is returned last.
    ''' </summary>
    Private Function InitializeInitialVariables() As Integer

        WriteLog(ResourceLookup.GDDczct0Cl(3858))
        Dim hr As Integer = SetVideoFormat()
        If hr < 0 Then

            ' Return the HR code
            Return hr
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(3900))
        hr = InitializeOutputFile()
        If hr < 0 Then

            ' Return the HR code
            Return hr
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(3944))
        hr = SetupAudioInputDevice()
        If hr < 0 Then

            ' Return the HR code
            Return hr
        End If

        If (IsAudioEnabled() AndAlso IsVistaOrLater()) Then

            WriteLog(ResourceLookup.GDDczct0Cl(3992))
            ' Register for default playback and capture change
            SetDeviceNotifications(True)
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(4070))
        hr = SetRegionToCapture()
        If hr < 0 Then
            ' Return the HR code
            Return hr
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(4114))
        hr = SetCursorSettings()
        If hr < 0 Then
            ' Return the HR code
            Return hr
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(4156))
        hr = SetTextOverlaySettings()
        WriteLog(ResourceLookup.GDDczct0Cl(4208) & hr.ToString())
        Return hr
    End Function
#End Region

    ''' <summary>
    ''' Always returns 0.
    ''' </summary>
    Private Function SetRegionToCapture() As Integer

        _dsRecorder.SetRecordRegion(screenRegion)
        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 without changes unless IS_TELVOZO. Cursor, mouse effects, then image overlays;
    ''' falling off the end returns 0.
    ''' </summary>
    Private Function SetCursorSettings() As Integer
        Dim hr As Integer
        If (Not IS_TELVOZO) Then Return hr

        WriteLog(ResourceLookup.GDDczct0Cl(4296))

        WriteLog(ResourceLookup.GDDczct0Cl(4340))

        ' Set the mouse cursor settings
        hr = SetMouseCursorDetail()

        If hr < 0 Then

            Return hr
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(4374))

        ' Set the mouse effect settings
        hr = SetMouseEffectDetail()
        If hr < 0 Then

            Return hr
        End If

        'burn image overlays at last
        Dim isOverlayEnabled As Boolean = objSettingsStructure.objEffectSettings.ImageOverlaySettings.EnableImageOverlay <> 0

        SetImageOverlayInformation()
        WriteLog(ResourceLookup.GDDczct0Cl(4406))

    End Function

    ''' <summary>
    ''' Returns early, leaving the recorder's overlay settings untouched, when overlays are disabled
    ''' or the list is Nothing. Only selected images whose file exists are passed on.
    ''' </summary>
    Private Sub SetImageOverlayInformation()

        Dim rect As DSRecorder.Rect
        ' Prepare a list of images which needs to be overlayed
        Dim foundImages As New List(Of DSRecorder.ImageInfo)

        ' Prepare a list of elements to overlay the image upon
        Dim objTagImageInfo As New DSRecorder.ImageInfo()

        If objSettingsStructure.objEffectSettings.ImageOverlaySettings.EnableImageOverlay = 0 Then

            Return
        End If

        If IsNothing(objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages) Then

            Return
        End If

        ' Prepare a list of images which needs to be overlayed
        For iCount As Integer = 0 To objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages.Count - 1

            ' Check whether the selected flag is ON or OFF

            If Not objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).IsImageSelected Then

                Continue For
            End If

            ' Initialize the structure for each Image
            objTagImageInfo = New DSRecorder.ImageInfo()

            'Retrieve the Rectangle LeftPoint
            rect.Left = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Position.Left

            'Retrieve the Rectangle Top 
            rect.Top = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Position.Top

            'Retrieve the Rectangle Right 
            rect.Right = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Position.Right

            'Retrieve the Rectangle Bottom 
            rect.Bottom = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Position.Bottom

            ' Store the rectangle in the new structure
            objTagImageInfo.Position = rect

            ' Store the duration of the image
            objTagImageInfo.Duration = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Duration

            ' Check whether the path is present or not , if present only then add the image to filter
            If File.Exists(objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Path) Then

                ' Store the path
                objTagImageInfo.Path = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Path

                ' Store the selection flag to be ON
                objTagImageInfo.IsImageSelected = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).IsImageSelected

                ' Set the height and width
                objTagImageInfo.Height = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Height
                objTagImageInfo.Width = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).Width

                ' Set the lock aspect ratio
                objTagImageInfo.LockAspectRatio = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).LockAspectRatio

                ' Set the transparency
                objTagImageInfo.TransparencyLevel = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).TransparencyLevel
                ' Transparency is kept within 0.1 to 1: 0 or below becomes 0.1, and e.g. 1.5
                ' becomes 1.
                If objTagImageInfo.TransparencyLevel <= 0 Then
                    objTagImageInfo.TransparencyLevel = 0.1
                End If
                If objTagImageInfo.TransparencyLevel > 1 Then
                    objTagImageInfo.TransparencyLevel = 1
                End If
                ' Set the edited flag
                objTagImageInfo.OverlayEdited = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).OverlayEdited
                objTagImageInfo.ImagePosition = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).ImagePosition
                objTagImageInfo.UseAlignment = objSettingsStructure.objEffectSettings.ImageOverlaySettings.OverlayImages(iCount).UseAlignment

                foundImages.Add(objTagImageInfo)
            End If

        Next

        ' add a small transparent image when only one image is found
        If foundImages.Count = 1 Then
            objTagImageInfo.TransparencyLevel = 0
            objTagImageInfo.Height = 10
            objTagImageInfo.Width = 10
            rect.Left = 0
            rect.Top = 0
            rect.Right = 10
            rect.Bottom = 10
            objTagImageInfo.Position = rect
            foundImages.Add(objTagImageInfo)
        End If

        ' The enable flag is only ever set to 1 here and never cleared. The image list and total
        ' area are written even when the list is empty.
        If (foundImages.Count > 0) Then

            ' Enable image overlay only when we find atleast one image otherwise do not enable it
            _dsRecorder.EnableImageOverlay = CByte(1)
        End If

        _dsRecorder.OverlayImages = foundImages

        'Retrieve the Rectangle LeftPoint
        rect.Left = objSettingsStructure.objEffectSettings.ImageOverlaySettings.TotalOverlayRectArea.Left

        'Retrieve the Rectangle Top 
        rect.Top = objSettingsStructure.objEffectSettings.ImageOverlaySettings.TotalOverlayRectArea.Top

        'Retrieve the Rectangle Right 
        rect.Right = objSettingsStructure.objEffectSettings.ImageOverlaySettings.TotalOverlayRectArea.Right

        'Retrieve the Rectangle Bottom 
        rect.Bottom = objSettingsStructure.objEffectSettings.ImageOverlaySettings.TotalOverlayRectArea.Bottom

        ' Store the rectangle area enclosed by all the images
        _dsRecorder.TotalOverlayRectangleArea = rect
    End Sub

    ''' <summary>
    ''' Replaces the shared image-overlay settings with two fixed entries that have empty paths,
    ''' with the overlay disabled. The total area from 100,100 to 637,595 encloses both rectangles.
    ''' </summary>
    Private Sub SetImageOverlayDetailsInDSRecorder()
        Dim objImageSettings As New Globals.ImageOverlaySettings()
        Dim objTagImageInfo As DSRecorder.ImageInfo

        ' Create a list of type image info
        Dim objTagImageList As New List(Of DSRecorder.ImageInfo)

        ' Create a tag of type rectangle
        Dim tagRect As New DSRecorder.Rect

        'disable first
        objImageSettings.EnableImageOverlay = 0

        'first image
        objTagImageInfo = New DSRecorder.ImageInfo()

        'path
        objTagImageInfo.Path = ""

        'duration
        objTagImageInfo.Duration = -1

        'set height and width
        objTagImageInfo.Height = 195
        objTagImageInfo.Width = 237

        'selected
        objTagImageInfo.IsImageSelected = True

        'lock aspect ratio
        objTagImageInfo.LockAspectRatio = False

        'transparency
        objTagImageInfo.TransparencyLevel = 0.5

        'create rectangle area

        'Retrieve the Rectangle LeftPoint
        tagRect.Left = 100

        'Retrieve the Rectangle Top 
        tagRect.Top = 100

        'Retrieve the Rectangle Right 
        tagRect.Right = 337

        'Retrieve the Rectangle Bottom 
        tagRect.Bottom = 295

        ' Store the rectangle in the structure
        objTagImageInfo.Position = tagRect

        objTagImageList.Add(objTagImageInfo)

        'second image
        objTagImageInfo = New DSRecorder.ImageInfo()

        'path
        objTagImageInfo.Path = ""

        'duration
        objTagImageInfo.Duration = -1

        'set height and width
        objTagImageInfo.Height = 237
        objTagImageInfo.Width = 195

        'selected
        objTagImageInfo.IsImageSelected = True

        'lock aspect ratio
        objTagImageInfo.LockAspectRatio = False

        'transparency
        objTagImageInfo.TransparencyLevel = 0.5

        'create rectangle area

        'Retrieve the Rectangle LeftPoint
        tagRect.Left = 400

        'Retrieve the Rectangle Top 
        tagRect.Top = 400

        'Retrieve the Rectangle Right 
        tagRect.Right = 637

        'Retrieve the Rectangle Bottom 
        tagRect.Bottom = 595

        ' Store the rectangle in the structure
        objTagImageInfo.Position = tagRect

        objTagImageList.Add(objTagImageInfo)

        'add to list
        objImageSettings.SetOverlayImageInfoList(objTagImageList)

        'create complete area
        'Retrieve the Rectangle LeftPoint
        tagRect.Left = 100

        'Retrieve the Rectangle Top 
        tagRect.Top = 100

        'Retrieve the Rectangle Right 
        tagRect.Right = 637

        'Retrieve the Rectangle Bottom 
        tagRect.Bottom = 595

        objImageSettings.TotalOverlayRectArea = tagRect

        objSettingsStructure.objEffectSettings.ImageOverlaySettings = objImageSettings
    End Sub

    Private Function SetTextOverlaySettings() As Integer
        ' Returns 0 without changes unless IS_TELVOZO.
        Dim textOverlayPtrs() As IntPtr
        Dim hr As Integer

        If (Not IS_TELVOZO) Then Return hr

        WriteLog(ResourceLookup.GDDczct0Cl(4462))

        Dim textOverlay As New DSRecorder.tagTextOverlay
        ' The upper bound is Count - 1, so an empty overlay list gives a zero-length array.
        textOverlayPtrs = New IntPtr(objSettingsStructure.objEffectSettings.objAnnotationStamp.tag_TextOverlayList.Count - 1) {}
        Dim overlayPtr As IntPtr = IntPtr.Zero

        WriteLog(ResourceLookup.GDDczct0Cl(4520))

        ' Copy each text overlay to unmanaged memory
        For index As Integer = 0 To objSettingsStructure.objEffectSettings.objAnnotationStamp.tag_TextOverlayList.Count - 1
            ' Each overlay structure gets its own unmanaged block, and only the pointers reach the
            ' recorder. These blocks are not freed in this class, so they stay valid while the
            ' recorder reads them.
            overlayPtr = Marshal.AllocHGlobal(Marshal.SizeOf(objSettingsStructure.objEffectSettings.objAnnotationStamp.tag_TextOverlayList(index)))
            WriteLog(ResourceLookup.GDDczct0Cl(4564) & index.ToString())
            Marshal.StructureToPtr(objSettingsStructure.objEffectSettings.objAnnotationStamp.tag_TextOverlayList(index), overlayPtr, False)
            WriteLog(ResourceLookup.GDDczct0Cl(4612) & index.ToString())
            textOverlayPtrs(index) = overlayPtr
            WriteLog(ResourceLookup.GDDczct0Cl(4660) & index.ToString())
        Next

        WriteLog(ResourceLookup.GDDczct0Cl(4708))
        _dsRecorder.TextOverlays = textOverlayPtrs

        WriteLog(ResourceLookup.GDDczct0Cl(4772))
        _dsRecorder.IsToShowTextOverlays = IIf(objSettingsStructure.objEffectSettings.objAnnotationStamp.IsToShowTextOverlay, 1, 0)

        WriteLog(ResourceLookup.GDDczct0Cl(4826))
        _dsRecorder.IsToShowElapseTime = IIf(objSettingsStructure.objEffectSettings.objAnnotationStamp.IsToShowEllapseTimeOverlay, 1, 0)

        WriteLog(ResourceLookup.GDDczct0Cl(4896))
        If _dsRecorder.IsToShowElapseTime = 1 Then
            WriteLog(ResourceLookup.GDDczct0Cl(4962))
            _dsRecorder.SetElapsedTimeString = MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_ElapsedTime)
        End If

        _dsRecorder.IsToShowDateTimeOverlay = IIf(objSettingsStructure.objEffectSettings.objAnnotationStamp.IsToShowDateTimeOverlay, 1, 0)
        WriteLog(ResourceLookup.GDDczct0Cl(5026))

        ' With both date-time and elapsed time on, a placeholder in the date-time text is replaced
        ' by the localized elapsed-time label. The change is written back to the shared settings,
        ' and the Contains check keeps it from being applied twice.
        If objSettingsStructure.objEffectSettings.objAnnotationStamp.IsToShowDateTimeOverlay AndAlso objSettingsStructure.objEffectSettings.objAnnotationStamp.IsToShowEllapseTimeOverlay Then
            If Not objSettingsStructure.objEffectSettings.objAnnotationStamp.DateTimeOverlay.actualString.Contains(MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_ElapsedTime)) Then
                Dim dateTimeOverlay As New DSRecorder.tagTextOverlay
                dateTimeOverlay = objSettingsStructure.objEffectSettings.objAnnotationStamp.DateTimeOverlay
                dateTimeOverlay.actualString = dateTimeOverlay.actualString.Replace(ResourceLookup.GDDczct0Cl(5102), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_ElapsedTime))
                objSettingsStructure.objEffectSettings.objAnnotationStamp.DateTimeOverlay = dateTimeOverlay
            End If
        End If

        ' The date-time overlay is always marshalled, even when it is not shown.
        overlayPtr = Marshal.AllocHGlobal(Marshal.SizeOf(objSettingsStructure.objEffectSettings.objAnnotationStamp.DateTimeOverlay))
        WriteLog(ResourceLookup.GDDczct0Cl(5130))
        Marshal.StructureToPtr(objSettingsStructure.objEffectSettings.objAnnotationStamp.DateTimeOverlay, overlayPtr, False)
        WriteLog(ResourceLookup.GDDczct0Cl(5176))
        _dsRecorder.DateTimeOverlayPtr = overlayPtr

        WriteLog(ResourceLookup.GDDczct0Cl(5228))
        _dsRecorder.DateTimeFormatNumber = 4
        _dsRecorder.SetDateTimeFormat = CType(objSettingsStructure.objEffectSettings.objAnnotationStamp.DateTimeFormatNumber, DSRecorder.DateTimeFormat)

        WriteLog(ResourceLookup.GDDczct0Cl(5296))
        _dsRecorder.SetApplicationLocale = GetApplicationLanguage()

        WriteLog(ResourceLookup.GDDczct0Cl(5352))
        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 in every path. A built-in cursor takes precedence, and the file cursor is used
    ''' only when DisplayCustomCursor is not 1. If loading fails, the recorder keeps its current
    ''' cursor.
    ''' </summary>
    Private Function SetMouseCursorDetail() As Integer
        Dim hr As Integer

        If (Not IS_TELVOZO) Then Return hr

        Dim cursorFile As String
        ' hInstance stays zero, which LoadImage needs for a stand-alone file loaded with
        ' LR_LOADFROMFILE. A width and height of 0 load the cursor at its actual size.
        Dim hInstance As IntPtr

        ' 2 = IMAGE_CURSOR, 16 = LR_LOADFROMFILE
        If objSettingsStructure.objEffectSettings.objCustomMouseCursor.DisplayCustomCursor = 1 Then

            Select Case objSettingsStructure.objEffectSettings.objCustomMouseCursor.SelectedCustomCursor
                Case 1
                    _customCursorHandle = LoadImage(hInstance, ResourceLookup.GDDczct0Cl(5416), 2, 0, 0, 16)
                Case 0
                    _customCursorHandle = LoadImage(hInstance, ResourceLookup.GDDczct0Cl(5458), 2, 0, 0, 16)
                Case 2
                    _customCursorHandle = LoadImage(hInstance, ResourceLookup.GDDczct0Cl(5498), 2, 0, 0, 16)
                Case 3
                    _customCursorHandle = LoadImage(hInstance, ResourceLookup.GDDczct0Cl(5536), 2, 0, 0, 16)
                Case 5
                    _customCursorHandle = LoadImage(hInstance, ResourceLookup.GDDczct0Cl(5566), 2, 0, 0, 16)
                Case 4
                    _customCursorHandle = LoadImage(hInstance, ResourceLookup.GDDczct0Cl(5600), 2, 0, 0, 16)
                ' Unknown selections fall back to the same cursor as selection 2.
                Case Else
                    _customCursorHandle = LoadImage(hInstance, ResourceLookup.GDDczct0Cl(5498), 2, 0, 0, 16)
            End Select

            If _customCursorHandle = IntPtr.Zero Then
                Return hr
            End If

            _dsRecorder.SetMouseCursor = _customCursorHandle

        ElseIf objSettingsStructure.objEffectSettings.objCustomMouseCursor.DisplyCursorFromFile = 1 Then

            cursorFile = objSettingsStructure.objEffectSettings.objCustomMouseCursor.FilePathForCursor

            If Not IsCursorFile(cursorFile) Then
                Return hr
            End If

            _customCursorHandle = LoadImage(hInstance, cursorFile, 2, 0, 0, 16)

            If _customCursorHandle = IntPtr.Zero Then
                Return hr
            End If

            _dsRecorder.SetMouseCursor = _customCursorHandle
        End If

    End Function

    ''' <summary>
    ''' Returns 0, and without IS_TELVOZO nothing changes. UpdateRecordingEffects also calls this
    ''' during recording, so every value is pushed again each time.
    ''' </summary>
    Private Function SetMouseEffectDetail() As Integer
        Dim hr As Integer

        If (Not IS_TELVOZO) Then Return hr

        ' Enable or disable mouse movement highlight
        If objSettingsStructure.objEffectSettings.objMouseEffects.EnableHighlightMouseMovements = 1 Then

            _dsRecorder.EnableMouseHighlight = True
        Else
            _dsRecorder.EnableMouseHighlight = False
        End If

        'set mouse movement color
        Dim color As Color = objSettingsStructure.objEffectSettings.objMouseEffects.MouseMovementColor

        _dsRecorder.SetMouseHightLightColor(color.R, color.G, color.B)

        'set shape size
        _dsRecorder.MouseHighlightSize = objSettingsStructure.objEffectSettings.objMouseEffects.MouseMovementShapeSize

        'set transparency
        _dsRecorder.MouseOpacity = objSettingsStructure.objEffectSettings.objMouseEffects.MouseHighlightTransparency

        'set shape
        _dsRecorder.SetMouseHighlightShape = objSettingsStructure.objEffectSettings.objMouseEffects.MouseMovementShape

        ' Enable or disable left mouse click highlight
        If objSettingsStructure.objEffectSettings.objMouseEffects.EnableHighlightLeftMouseClick = 1 Then

            _dsRecorder.EnableMouseLeftClick = True
        Else
            _dsRecorder.EnableMouseLeftClick = False
        End If

        'set left mouse color
        color = objSettingsStructure.objEffectSettings.objMouseEffects.LeftMouseColor

        _dsRecorder.SetMouseLeftClickColor(color.R, color.G, color.B)

        'set LeftClick move size
        _dsRecorder.MouseLeftClickSize = objSettingsStructure.objEffectSettings.objMouseEffects.LeftMouseShapeSize

        'set shape
        _dsRecorder.MouseLeftClickShape = objSettingsStructure.objEffectSettings.objMouseEffects.MouseMovementShape
        _dsRecorder.MouseLeftClickBorderWidth = 1

        'set LeftButtonDown color
        _dsRecorder.MouseLeftButtonDownHighlightSize = objSettingsStructure.objEffectSettings.objMouseEffects.LeftMouseShapeSize
        ' color still holds LeftMouseColor at this point. The right-button colour must be read
        ' only after this line, or the left button-down highlight takes the wrong colour.
        _dsRecorder.SetMouseLeftButtonDownHighlightColor(color.R, color.G, color.B)


        ' Enable or disable right mouse click highlight
        If objSettingsStructure.objEffectSettings.objMouseEffects.EnableHighlightRightMouseClick = 1 Then

            _dsRecorder.EnableMouseRightClick = True
        Else
            _dsRecorder.EnableMouseRightClick = False
        End If

        'set right mouse color
        color = objSettingsStructure.objEffectSettings.objMouseEffects.RightMouseColor

        _dsRecorder.SetMouseRightClickColor(color.R, color.G, color.B)

        'set MouseRightClickSize
        _dsRecorder.MouseRightClickSize = objSettingsStructure.objEffectSettings.objMouseEffects.RightMouseShapeSize

        'set shape
        _dsRecorder.MouseRightClickShape = objSettingsStructure.objEffectSettings.objMouseEffects.MouseMovementShape
        _dsRecorder.MouseRightClickBorderWidth = 1

        'set Right ButtonDown color
        _dsRecorder.MouseRightButtonDownHighlightSize = objSettingsStructure.objEffectSettings.objMouseEffects.RightMouseShapeSize
        _dsRecorder.SetMouseRightButtonDownHighlightColor(color.R, color.G, color.B)

        Return hr
    End Function

    ''' <summary>
    ''' True only for an existing file with one of the two accepted extensions, compared without
    ''' regard to case.
    ''' </summary>
    Private Function IsCursorFile(filename As String) As Boolean

        ' Validate whether file exists
        If (File.Exists(filename) = False) Then

            ' file does not exist do not retrieve the handle
            Return False

        Else

            ' Now validate whether cursor is being accquired from a cursor OR a icon
            If (String.Compare(Path.GetExtension(filename), ResourceLookup.GDDczct0Cl(5628), True) = 0) Or (String.Compare(Path.GetExtension(filename), ResourceLookup.GDDczct0Cl(5640), True) = 0) Then

                ' file exists and filled with appropriate extension
                Return True
            Else

                ' file has another extension
                Return False
            End If
        End If
    End Function

    Public Sub ChangeRecordingLocation(xPos As Integer, yPos As Integer)
        _dsRecorder.ChangeLocation(xPos, yPos)
    End Sub

    ''' <summary>
    ''' The size passes through without the even trimming done in the constructor.
    ''' </summary>
    Public Sub ChangeSize(rectSize As Rectangle)
        _dsRecorder.ChangeRecordingRegionSize(rectSize)
    End Sub


    ''' <summary>
    ''' Only screen recordings pick a format, so audio-only recording leaves the output extension as
    ''' previously set. An unmatched format name sets no extension and returns 0, and WebM always
    ''' returns 0.
    ''' </summary>
    Private Function SetVideoFormat() As Integer

        Dim hr As Integer = 0

        'get selected video format for recording
        If _isScreenRecording Then

            Dim selectedProfile As ProfileManager.WMV = Nothing
            Dim defaultVideoFormat As String = objSettingsStructure.objFormatSettings.DefaultRecFormat ' Retrieve DefaultRecFormat

            Select Case defaultVideoFormat
                Case (ResourceLookup.GDDczct0Cl(2144))
                    _dsRecorder.VideoFormat = VideoFormats.WMV
                    SetOutputExtension(ResourceLookup.GDDczct0Cl(1208)) 'set file extension
                    hr = SetWMVProfile()
                Case (ResourceLookup.GDDczct0Cl(2198))
                    _dsRecorder.VideoFormat = VideoFormats.WMV
                    SetOutputExtension(ResourceLookup.GDDczct0Cl(1208)) 'set file extension
                    hr = SetMSRPWMVProfile()
                Case (ResourceLookup.GDDczct0Cl(2260))
                    _dsRecorder.VideoFormat = VideoFormats.MOV
                    SetOutputExtension(ResourceLookup.GDDczct0Cl(1220)) 'set file extension

                    'select appropriate profile
                    hr = SetMpeg4ProfileForNonTELVOZO(Formats.MPEG)
                    selectedProfile = GetMpeg4Or3gpFilterBasedOnSelectedVQSlider(Formats.MPEG)
                Case (ResourceLookup.GDDczct0Cl(2286))
                    _dsRecorder.VideoFormat = VideoFormats.WebM
                    'Update web settings
                    UpdateWebmSettingsInDsRecorder()
                    SetOutputExtension(ResourceLookup.GDDczct0Cl(1232)) 'set file extension
            End Select

            ' Only the MOV branch sets selectedProfile, and its rates are copied straight into the
            ' recorder.
            If Not IsNothing(selectedProfile) Then
                _dsRecorder.FrameRate = selectedProfile.FrameRate
                _dsRecorder.VideoBitRate = selectedProfile.VideoBitRate
                _dsRecorder.AudioBitRate = selectedProfile.AudioBitRate
                _dsRecorder.AudioChannels = selectedProfile.Channels
                _dsRecorder.AudioSampleRate = selectedProfile.AudioFrequency
            End If

        End If

        WriteLog(String.Format(ResourceLookup.GDDczct0Cl(5652), GetOutputExtension()))

        Return hr
    End Function

    Private Sub UpdateWebmSettingsInDsRecorder()
        Dim settings As Dictionary(Of String, String)
        Dim profResource As New ProfileManager.ProfileExtractor
        'get webm settings
        settings = profResource.GetWebmProfileSettingsByName(objSettingsStructure.objFormatSettings.SelectedWebmProfile)
        _dsRecorder.WebmProfileSettings = settings
        _dsRecorder.SetFramerate = GetFramerateForRecording(settings)
    End Sub

    ''' <summary>
    ''' Example: time lapse on with a playback rate of 10 gives 10, even with motion detection on.
    ''' With neither, the profile's rate string is parsed.
    ''' </summary>
    Private Function GetFramerateForRecording(webmProfileSettings As Dictionary(Of String, String)) As Double
        'Note:It's advised to create deep copy of objSettingsStructure.objRecordingSettings instead of using global variable
        Dim RecordingSettings As Globals.Globals.RecordingSettings = objSettingsStructure.objRecordingSettings
        If (RecordingSettings.IsAdvancedOptionsSelected AndAlso RecordingSettings.IsTimeLapse = 1 AndAlso
          RecordingSettings.TimeLapsePlaybackFps <> 0) Then
            Return RecordingSettings.TimeLapsePlaybackFps
        ElseIf (RecordingSettings.IsAdvancedOptionsSelected AndAlso RecordingSettings.IsMotionDetectionEnabled) Then
            Return 6
        Else
            ' Throws if the profile lacks this key or the value is not numeric. The parse uses the
            ' current culture.
            Return Convert.ToDouble(webmProfileSettings(ResourceLookup.GDDczct0Cl(5712)))
        End If
    End Function

    '***************AUDIO RECORDING CHANGES******************
#Region "AUDIO RECORDING SPECIFIC"

#Region "Set ASF/WMV Profile for File Saving"
    ''' <summary>
    ''' channels counts the selected sources, 0 to 2. A second ASF profile, for the second device,
    ''' is built only when both microphone and speaker are selected. The return reflects the last
    ''' profile built and is -1 when that profile is Nothing.
    ''' </summary>
    Private Function SetWMVProfile() As Integer

        WriteLog(ResourceLookup.GDDczct0Cl(5734))
        Dim channels As Integer

        If (IsAudioEnabled()) Then
            WriteLog(ResourceLookup.GDDczct0Cl(5770))
            If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1) Then
                channels = channels + 1
            End If

            If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then
                channels = channels + 1
            End If

            WriteLog(ResourceLookup.GDDczct0Cl(5814) & channels.ToString)
        End If

        Dim profileString As String = GetWMVProfileNameObtainedByIndex(True, 1)
        _dsRecorder.ASFProfileFromCustomFiles = profileString

        ' If channel selected is dual try generating a custom WMV profile for second audio 
        ' device
        If ((IsAudioEnabled()) AndAlso channels = 2) Then
            profileString = GetWMVProfileNameObtainedByIndex(False, 1)

            'Add 2nd profile if channels are two
            _dsRecorder.ASFProfileFor2ndAudioDevice = profileString
        End If

        If profileString Is Nothing Then
            Return -1
        Else
            Return 0
        End If

    End Function
#End Region

    ''' <summary>
    ''' Uses the same device counting and return rule as SetWMVProfile, with the profile taken from
    ''' the TELVOZO WMV selection.
    ''' </summary>
    Private Function SetMSRPWMVProfile() As Integer
        Dim channels As Integer
        If (IsAudioEnabled()) Then
            If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1) Then
                channels = channels + 1
            End If

            If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then
                channels = channels + 1
            End If
        End If

        Dim profileString As String = GetWMVProfileNameUsingVQSlider(GetTelvozoWMVFilterBasedOnSelectedVQSlider(), True, 1)
        _dsRecorder.ASFProfileFromCustomFiles = profileString

        ' If channel selected is dual try generating a custom WMV profile for second audio 
        ' device
        If ((IsAudioEnabled()) AndAlso channels = 2) Then
            profileString = GetWMVProfileNameUsingVQSlider(GetTelvozoWMVFilterBasedOnSelectedVQSlider(), False, 1)

            'Add 2nd profile if channels are two
            _dsRecorder.ASFProfileFor2ndAudioDevice = profileString
        End If

        If profileString Is Nothing Then
            Return -1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Uses the same device counting and return rule as SetWMVProfile, with the profile taken from
    ''' the MPEG4 selection.
    ''' </summary>
    Private Function SetMpeg4ProfileForNonTELVOZO(ByVal format As ProfileManager.Formats) As Integer
        Dim channels As Integer
        If (IsAudioEnabled()) Then
            If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1) Then
                channels = channels + 1
            End If

            If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then
                channels = channels + 1
            End If
        End If

        Dim profileString As String = GetWMVProfileNameUsingVQSlider(GetMpeg4Or3gpFilterBasedOnSelectedVQSlider(format), True, 1)
        _dsRecorder.ASFProfileFromCustomFiles = profileString

        ' If channel selected is dual try generating a custom WMV profile for second audio 
        ' device
        If ((IsAudioEnabled()) AndAlso channels = 2) Then
            profileString = GetWMVProfileNameUsingVQSlider(GetMpeg4Or3gpFilterBasedOnSelectedVQSlider(format), False, 1)

            'Add 2nd profile if channels are two
            _dsRecorder.ASFProfileFor2ndAudioDevice = profileString
        End If

        If profileString Is Nothing Then
            Return -1
        Else
            Return 0
        End If
    End Function


#Region "Audio Input Device Selection"
    '***********************************
    Private Function InitializeOutputFile() As Integer
        Dim res As Integer = -1

        'Prepare the storage folder
        res = PrepareStorageFolder()

        If (res < 0) Then
            Return res
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(5860))

        '*****Audio*****
        Dim path As String
        ' With time segments on, the recorder gets an empty file name. Otherwise it gets a name
        ' not yet taken in the storage folder.
        If (objSettingsStructure.objGeneralSettings.ApplyTimeSegment = 1) Then
            _dsRecorder.SetOutputFileName = String.Empty
        Else
            path = GetName(FOLDER_NAME, GetOutputExtension())
            _dsRecorder.SetOutputFileName = String.Format(ResourceLookup.GDDczct0Cl(1272), path, GetOutputExtension())
        End If

        ' The recording type is reset to NORMAL_RECORDING on every start.
        SetRecordingType(RecordingManager.RecordingType.NORMAL_RECORDING)
        WriteLog(ResourceLookup.GDDczct0Cl(5908))
        _dsRecorder.SetTagText = String.Format(ResourceLookup.GDDczct0Cl(5966), Globals.Globals.AppTitle, MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_StickyNoteHelpText), ResourceLookup.GDDczct0Cl(3226), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_TryItOutHelpText))

        WriteLog(ResourceLookup.GDDczct0Cl(5996))
        Return res
    End Function

    ''' <summary>
    ''' The plain name is returned when no file of that name and extension exists in the
    ''' storage folder. Otherwise the first free counter from 1 upward is appended; e.g. with the
    ''' plain name and counter 1 taken, counter 2 is used. Nothing is created here, so the name is
    ''' only free at the moment of the check.
    ''' </summary>
    Private Function GetName(ByVal strFolderName As String, ByVal extension As String) As String
        Dim counter As Integer = 1
        Dim path As String = String.Format(ResourceLookup.GDDczct0Cl(1288), strFolderName)

        If File.Exists(String.Format(ResourceLookup.GDDczct0Cl(1298), GetStoragePath().TrimEnd(Chr(92)), path, extension)) Then
            path = String.Format(ResourceLookup.GDDczct0Cl(1272), strFolderName, counter)

            While (File.Exists(String.Format(ResourceLookup.GDDczct0Cl(1298), GetStoragePath().TrimEnd(Chr(92)), path, extension)))
                counter += 1
                path = String.Format(ResourceLookup.GDDczct0Cl(1272), strFolderName, counter)
            End While

            Return path
        Else
            Return path
        End If
    End Function

    ''' <summary>
    ''' Capture flags, time lapse and motion detection are pushed before the audio check, so they
    ''' also apply to video-only recordings.
    ''' </summary>
    Private Function SetupAudioInputDevice() As Integer
        Dim audioDevice As List(Of String)
        Dim hr As Integer = 0

        ''*****Audio*****
        _dsRecorder.CaptureMouse = IIf(objSettingsStructure.objRecordingSettings.CaptureMouseCursor = 1, True, False)
        _dsRecorder.CaptureLayeredWindow = IIf(objSettingsStructure.objRecordingSettings.CaptureTranslucentWindow = 1, True, False)
        SetTimeLapseSettings()
        SetMotionDetectionSettings()
        _dsRecorder.BoostScreenRecordingPerformance = IIf(objSettingsStructure.objRecordingSettings.BoostScreenRecordingPerformance, 1, 0)
        '' Audio recording is off by default
        If (IsAudioEnabled() = False) Then

            _dsRecorder.AudioRecording = False
            Return hr
        End If

        audioDevice = New List(Of String)

        Dim guid As String
        Dim audioName As String
        Dim objdevenumerator As DeviceEnumerator
        Dim messageBoxResult As DialogResult
        Dim yesnoresult As DialogResult
        Dim emptyDeviceInfo As New AudioDeviceInfo

        ' Before Vista the current default capture device is saved first, so RestoreMicrophoneLine
        ' can reselect it after stopping. The configured device is always added on this path, so
        ' the empty-list prompt below cannot occur.
        If (_isVistaOrLater = False) Then

            _microphoneName = GetDefaultCaptureDevice(_microphoneGUID)
            audioDevice.Add(objSettingsStructure.objRecordingSettings.AudioDeviceName)

            hr = SelectDefaultAudioLine()
            If hr < 0 Then

                ' failure in selecting default capture device
                Return hr
            End If
        Else
            audioName = String.Empty
            guid = String.Empty

            ' Add the speaker value
            If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then
                ' Each device entry is the name followed directly by the GUID.
                audioName = objSettingsStructure.objRecordingSettings.SpeakerName
                guid = objSettingsStructure.objRecordingSettings.SpeakerGUID

                objdevenumerator = New DeviceEnumerator()
                ' A missing default playback device turns the speaker off in the shared settings.
                ' Later profile builds and device notifications read that setting.
                If Not (objdevenumerator.RetrieveDefaultPlaybackDevice() = emptyDeviceInfo) Then

                    ''   default device is available just add the device information into queue

                    audioDevice.Add(audioName & guid)
                Else

                    '' set the IsSpeakerSelected INI settings as 0 (OFF) as default
                    '' device has already been removed
                    objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 0
                End If
            End If

            ' Add microphone value
            If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1) Then
                audioName = objSettingsStructure.objRecordingSettings.MicroPhoneName
                guid = objSettingsStructure.objRecordingSettings.MicrophoneGUID

                ' Check whether Microphone is present or not
                If IsDevicePresent(audioName, guid) Then

                    ' Microphone is available 
                    audioDevice.Add(audioName & guid)
                Else

                    ' Microphone is unavailable but speaker is being recorded
                    If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then

                        RaiseEvent WindowState(FormWindowState.Maximized)
                        ' Intiate message box for enabling Audio recording
                        messageBoxResult = ShowMessage(MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_MicrophoneNotFoundByAudioRecorder, String.Format(ResourceLookup.GDDczct0Cl(6046), audioName)), Globals.Globals.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        ' Answering No aborts the start with -1. Yes continues without the
                        ' microphone.
                        If (messageBoxResult = DialogResult.No) Then
                            hr = -1
                            Return hr
                        End If
                    End If

                    'Current Selected Audio Device is no longer present
                    objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 0
                    ' The microphone is switched off in the shared settings, and the WMV profile
                    ' is rebuilt so it no longer counts two audio sources.
                    hr = SetWMVProfile()

                End If

            End If

        End If

        ' With no usable device, No aborts with -1 and Yes records video without audio.
        If (audioDevice.Count = 0) Then

            RaiseEvent WindowState(FormWindowState.Maximized)
            yesnoresult = ShowMessage(MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_MainWindow_ErrorMsgForAudioRecordingWithNoAudioDeviceSelection), Globals.Globals.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

            If yesnoresult = Windows.Forms.DialogResult.No Then
                Return -1
            End If

            _dsRecorder.AudioRecording = False

            'First Set is audio recording false then construct graph as when graph is created with audio on and then change audio device to null the recording stop
            _isAudioRecordingSelected = False

            SetWMVProfile()
            _dsRecorder.AudioRecording = False
        Else
            _dsRecorder.AudioDevice = audioDevice
            _dsRecorder.AudioRecording = True
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Time lapse is forced off unless advanced options are selected.
    ''' </summary>
    Private Sub SetTimeLapseSettings()

        If (Not IS_TELVOZO) Then Return

        Dim timeLapseSeconds As Integer = 0

        ' Populate the time lapse efficient flags
        ' Time Lapse & Motion Detection both requires variables to be populated
        ' in order to make it work correctly
        _dsRecorder.IsTimeLapse = IIf(objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected,
                                      objSettingsStructure.objRecordingSettings.IsTimeLapse, 0)

        _dsRecorder.TimeLapseTime = objSettingsStructure.objRecordingSettings.TimeLapseSeconds
        ' The derived frame rate is TimeLapseValue / TimeLapseTime; e.g. 1 and 5 give 0.2. Time,
        ' value and rate are pushed even when time lapse is forced off.
        _dsRecorder.TimeLapseValue = objSettingsStructure.objRecordingSettings.TimeLapseValue

        'calculate frame rate for recording
        _dsRecorder.dbTimeLapseFrameRate = _dsRecorder.TimeLapseValue / _dsRecorder.TimeLapseTime
    End Sub

    ''' <summary>
    ''' Motion detection is on only with advanced options selected. Without IS_TELVOZO the recorder is
    ''' left untouched.
    ''' </summary>
    Private Sub SetMotionDetectionSettings()
        If (Not IS_TELVOZO) Then Return
        _dsRecorder.IsMotionDetectionEnabled = IIf(objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected _
                                                   AndAlso objSettingsStructure.objRecordingSettings.IsMotionDetectionEnabled, True, False)
    End Sub

    Private Function GetAudioVolume(ByVal strAudioDeviceName As String, ByVal audioVolume As Integer) As Double

    End Function

    ''' <summary>
    ''' Also caches the result in _isVistaOrLater; the constructor calls this so pre-Vista branches
    ''' read a valid flag from the start. Major version 6 and above counts as Vista or later.
    ''' </summary>
    Private Function IsVistaOrLater() As Boolean
        If [Environment].OSVersion.Version.Major >= 6 Then
            _isVistaOrLater = True
            Return True
        Else
            _isVistaOrLater = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Select the line of the default audio device
    ''' </summary>
    Private Function SelectDefaultAudioLine() As Integer
        ' Acts only before Vista. The microphone line is preferred when it is selected; otherwise
        ' the speaker line is used.
        Dim audioDeviceName As String = String.Empty

        If (_isVistaOrLater = False) Then
            If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1) Then
                audioDeviceName = objSettingsStructure.objRecordingSettings.MicroPhoneName
            Else
                audioDeviceName = objSettingsStructure.objRecordingSettings.SpeakerName
            End If

            If Not volController Is Nothing Then
                WriteLog(ResourceLookup.GDDczct0Cl(6060) & audioDeviceName & ResourceLookup.GDDczct0Cl(6162) + objSettingsStructure.objRecordingSettings.AudioDeviceName)
                volController.SelectLine(audioDeviceName, objSettingsStructure.objRecordingSettings.AudioDeviceName)
            End If
        End If

        Return 0
    End Function


    Private Function SelectAudioLine(ByVal audioDeviceName As String, ByVal audioDeviceGuid As String) As Integer
        If (_isVistaOrLater = False) Then
            If Not volController Is Nothing Then
                WriteLog(ResourceLookup.GDDczct0Cl(6194) & audioDeviceName & ResourceLookup.GDDczct0Cl(6162) & audioDeviceGuid)
                volController.SelectLine(audioDeviceName, audioDeviceGuid)
            End If
        End If

        Return 0
    End Function

    Private Sub RestoreMicrophoneLine()
        ' Acts only before Vista. Reselects the default capture line saved in
        ' SetupAudioInputDevice, and does nothing if no name was saved.
        If (_isVistaOrLater = False) Then
            If (_microphoneName IsNot Nothing) Then
                If (Not _microphoneName = String.Empty) Then SelectAudioLine(_microphoneName, _microphoneGUID)
            End If
        End If
    End Sub
#End Region


#End Region

#Region "Generate Output File"
    ''' <summary>
    ''' Prepare the storage folder for the output file
    ''' </summary>
    Private Function PrepareStorageFolder() As Integer
        Dim hr As Integer

        ' The storage path starts as the working folder itself, and a missing or unwritable folder
        ' shows a message and returns -1. The path is then replaced by a subfolder below it, so
        ' GetStoragePath gives a different value before and after this call.
        Try
            SetStoragePath(String.Format(ResourceLookup.GDDczct0Cl(1288), objSettingsStructure.objFileSaveSettings.WorkingFolder))

            If (Not Directory.Exists(GetStoragePath())) Or Not GlobalIO.CanReadWritePossible(GetStoragePath()) Then

                WriteLog(ResourceLookup.GDDczct0Cl(6326))
                RaiseEvent WindowState(FormWindowState.Maximized)
                ShowMessage(String.Format(ResourceLookup.GDDczct0Cl(2988), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_WorkingFolderMsg), ResourceLookup.GDDczct0Cl(3226), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_ProviderOptionsInvalidLocation)), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_Common_Error), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                hr = -1
                Return hr
            End If

            Dim fileext As String = IIf(IS_TELVOZO, ResourceLookup.GDDczct0Cl(6486), ResourceLookup.GDDczct0Cl(6510))

            If Directory.Exists(GetStoragePath()) Then
                SetStoragePath(String.Format(ResourceLookup.GDDczct0Cl(6532), GetStoragePath().TrimEnd(Chr(92)), fileext, ResourceLookup.GDDczct0Cl(6558)))
            Else
                SetStoragePath(String.Format(ResourceLookup.GDDczct0Cl(6532), Path.GetTempPath().TrimEnd(Chr(92)), fileext, ResourceLookup.GDDczct0Cl(6558)))
            End If

            If Directory.Exists(GetStoragePath()) Then

                'Handle log file edge cases - when we don't have sufficient access rights or the files are locked by another process.
                Try
                    ' Files left from a previous recording are deleted. The first failure ends the
                    ' loop and is only logged, so later files may remain.
                    Dim files() As String = Directory.GetFiles(GetStoragePath())

                    For Each fileName As String In files
                        File.Delete(fileName)
                    Next
                Catch ex As Exception
                    GlobalIO.WriteLog(ex.ToString())
                End Try

            End If

            If (Not Directory.Exists(GetStoragePath())) Then
                Directory.CreateDirectory(GetStoragePath())
            End If

            _dsRecorder.SetStoragePath = GetStoragePath()

            WriteLog(String.Format(ResourceLookup.GDDczct0Cl(6580), GetStoragePath()))

            Return hr

        Catch ex As Exception
            ' Any exception shows the same folder message and returns -1.
            GlobalIO.WriteLog(ex.ToString())

            RaiseEvent WindowState(FormWindowState.Maximized)

            ShowMessage(String.Format(ResourceLookup.GDDczct0Cl(2988), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_WorkingFolderMsg), ResourceLookup.GDDczct0Cl(3226), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_ProviderOptionsInvalidLocation)), MessageHandler.modMessages.GetText(MessageHandler.Messages.IDS_Common_Error), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

            hr = -1
            Return hr
        End Try
    End Function
#End Region

#Region "Asyn Open File"
    ''' <summary>
    ''' This function prepares the temporary folder and opens the file in it
    ''' </summary>
    Private Function OpenFile() As Integer
        ' The temp folder goes under the working folder, or under the system temp path when the
        ' working folder is missing. Old files are deleted one by one, and a failure is reported
        ' while the rest are still tried. Returns CreateTmpFile's result, or -1 on any
        ' exception.
        Dim hr As Integer

        Try
            Dim fileExtension As String = IIf(IS_TELVOZO, ResourceLookup.GDDczct0Cl(6486), ResourceLookup.GDDczct0Cl(6510))

            If Directory.Exists(objSettingsStructure.objFileSaveSettings.WorkingFolder) Then
                SetTempFolder(String.Format(ResourceLookup.GDDczct0Cl(6532), objSettingsStructure.objFileSaveSettings.WorkingFolder.TrimEnd(Chr(92)), fileExtension, ResourceLookup.GDDczct0Cl(6642)))
            Else
                SetTempFolder(String.Format(ResourceLookup.GDDczct0Cl(6532), Path.GetTempPath().TrimEnd(Chr(92)), fileExtension, ResourceLookup.GDDczct0Cl(6642)))
            End If

            If (Not Directory.Exists(GetTempFolder())) Then
                Directory.CreateDirectory(GetTempFolder())
            Else
                Dim files() As String = Directory.GetFiles(GetTempFolder())

                For Each fileName As String In files
                    Try
                        File.Delete(fileName)
                    Catch ex As Exception
                        ShowError(ex)
                    End Try

                Next
            End If

            hr = CreateTmpFile(GetTempFolder())

            Return hr
        Catch ex As Exception
            WriteLog(ResourceLookup.GDDczct0Cl(6658) & ex.Message)
            hr = -1
            Return hr
        End Try
    End Function
#End Region

#Region "Generate Profile For Streaming(Only)"
    Private Function GetWMVProfileNameObtainedByIndex(ByVal bStreaming As Boolean, ByVal retryCount As Integer) As String
        ' Create a new ProfileManger object.
        Dim resManager As ProfileExtractor
        Dim wmvProfileByString As Dictionary(Of String, WMV) = Nothing

        Try
            WriteLog(String.Format(ResourceLookup.GDDczct0Cl(6732), ResourceLookup.GDDczct0Cl(3226)))
            WriteLog(String.Format(ResourceLookup.GDDczct0Cl(6796), ResourceLookup.GDDczct0Cl(3226)))
            resManager = New ProfileExtractor()

            WriteLog(String.Format(ResourceLookup.GDDczct0Cl(6890), ResourceLookup.GDDczct0Cl(3226)))

            'Now retrieve the WMV profile selected by End User
            Dim selectedWMVProfile As String = objSettingsStructure.objFormatSettings.SelectedWMVProfile
            WriteLog(String.Format(ResourceLookup.GDDczct0Cl(6982), selectedWMVProfile, ResourceLookup.GDDczct0Cl(3226)))

            WriteLog(ResourceLookup.GDDczct0Cl(7030))

            ' An empty selection is treated as the custom profile.
            If (String.IsNullOrEmpty(selectedWMVProfile)) Then 'Profile is Custom

                WriteLog(ResourceLookup.GDDczct0Cl(7160))
                selectedWMVProfile = String.Format(ResourceLookup.GDDczct0Cl(1288), ResourceLookup.GDDczct0Cl(2802))
            End If
            WriteLog(String.Format(ResourceLookup.GDDczct0Cl(7222), selectedWMVProfile, ResourceLookup.GDDczct0Cl(3226)))

            ' A name missing from its list is replaced by the fallback name and the lookup
            ' repeats. The fallback name must resolve to an entry, or this loop does not end.
            Do

                If (String.Compare(selectedWMVProfile, ResourceLookup.GDDczct0Cl(2802), True) = 0) Then

                    'Working with Custom
                    wmvProfileByString = resManager.GetWMVProfiles(True)
                    WriteLog(ResourceLookup.GDDczct0Cl(7282) & wmvProfileByString.Count)
                Else

                    'Working with User Created values
                    wmvProfileByString = resManager.GetWMVProfiles(False)
                    WriteLog(ResourceLookup.GDDczct0Cl(7338) & wmvProfileByString.Count)

                End If

                If wmvProfileByString.ContainsKey(selectedWMVProfile) Then

                    'ok we have retrieved the result process it
                    _wmvProfile = wmvProfileByString.Item(selectedWMVProfile)

                    WriteLog(String.Format(ResourceLookup.GDDczct0Cl(7388), ResourceLookup.GDDczct0Cl(3226)))

                    Exit Do
                Else

                    selectedWMVProfile = String.Format(ResourceLookup.GDDczct0Cl(1288), ResourceLookup.GDDczct0Cl(2802))
                    WriteLog(String.Format(ResourceLookup.GDDczct0Cl(7432), selectedWMVProfile, ResourceLookup.GDDczct0Cl(3226)))
                End If
            Loop

            'Update the hieght and width
            _wmvProfile.Width = _widthCapture
            _wmvProfile.Height = _heightCapture

            'If we are using screen capture selection then DO NOT Disturb the value set in INI file corresponding to Video and Audio bit rate
            If (_measureRecommendedSettings AndAlso IsAudioEnabled()) Then

                'Get the optimal audio format
                Dim recommendedAudioDetail As AudioFormatInfo = GetRecommendedAudioSettingsForRecording(_wmvProfile)

                ' A zero in any recommended field means no match was found, and the profile keeps
                ' its stored audio values.
                If (Not (recommendedAudioDetail.AudioBitRate = 0 Or recommendedAudioDetail.AudioSampleRate = 0 Or recommendedAudioDetail.AudioChannel = 0)) Then

                    _wmvProfile.AudioBitRate = recommendedAudioDetail.AudioBitRate
                    ' Sample rates come in kHz; e.g. 48 becomes 48000.
                    _wmvProfile.AudioFrequency = recommendedAudioDetail.AudioSampleRate * 1000
                    _wmvProfile.Channels = recommendedAudioDetail.AudioChannel
                End If

            End If

            If (Not IsAudioEnabled()) Then
                WriteLog(ResourceLookup.GDDczct0Cl(7492))

                ' Without audio, a Video9 codec is replaced by the Video8 codec GUID. Only the
                ' GUID changes, not the codec name checked here.
                If CodecExtractor.ReturnCodecIsVideo9(_wmvProfile.VideoCodec) Then

                    _wmvProfile.VideoCodecGUID = New Guid(CodecExtractor.ReturnVideo8GUIDString())
                    WriteLog(ResourceLookup.GDDczct0Cl(7604))

                End If
            End If


            ' While recommended settings are being measured, the frame rate and boost flag are
            ' left as they are.
            If (Not _measureRecommendedSettings) Then

                WriteLog(ResourceLookup.GDDczct0Cl(7656))

                'Enable Boost performance for Screen Codecs
                If (ProfileManager.CodecExtractor.ReturnIsScreenCodec(_wmvProfile.VideoCodec)) Then
                    _dsRecorder.BoostPerformance = True
                    WriteLog(ResourceLookup.GDDczct0Cl(7712))
                Else
                    _dsRecorder.BoostPerformance = False
                    WriteLog(ResourceLookup.GDDczct0Cl(7760))
                End If

                ' Frame-rate priority: a non-zero time-lapse playback rate comes first, then a
                ' fixed 6 under motion detection, then the profile's own rate. The same rule is
                ' repeated in GetFramerateForRecording, GetMpeg4Or3gpFilterBasedOnSelectedVQSlider
                ' and GetWMVProfileNameUsingVQSlider, so keep all four in step.
                If (objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected AndAlso objSettingsStructure.objRecordingSettings.IsTimeLapse = 1 AndAlso
                              objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps <> 0) Then
                    _dsRecorder.SetFramerate = objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps
                    _wmvProfile.FrameRate = objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps
                ElseIf (objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected AndAlso objSettingsStructure.objRecordingSettings.IsMotionDetectionEnabled) Then
                    _dsRecorder.SetFramerate = 6
                    _wmvProfile.FrameRate = 6
                Else
                    _dsRecorder.SetFramerate = _wmvProfile.FrameRate
                End If

                WriteLog(ResourceLookup.GDDczct0Cl(7814) & _wmvProfile.FrameRate)
            End If

            profMgr = New ProfileManager.GenerateProfile(_wmvProfile)
            Dim retryCnt As Integer = 1
            Do

                WriteLog(ResourceLookup.GDDczct0Cl(7846) & retryCnt & ResourceLookup.GDDczct0Cl(3226))

                _generatedProfile = profMgr.CreateProfile(bStreaming,
                    _widthCapture,
                    _heightCapture, IsAudioEnabled(), retryCount)

                ' _isInitialCalled is never reset, so only the first profile build in this
                ' object's life calls CreateProfile a second time and keeps the second result.
                If (Not _isInitialCalled) Then
                    _isInitialCalled = True
                    _generatedProfile = profMgr.CreateProfile(bStreaming,
                    _widthCapture,
                    _heightCapture, IsAudioEnabled(), retryCount)

                End If

                WriteLog(profMgr.GetLog())

                WriteLog(String.Format(ResourceLookup.GDDczct0Cl(7900), _generatedProfile, ResourceLookup.GDDczct0Cl(3226)))

                ' Up to four attempts are made: retryCnt runs from 1 to 4, and the loop exits
                ' after the attempt made with retryCnt = 4. An empty or Nothing result counts as a
                ' failure.
                If (Not String.IsNullOrEmpty(_generatedProfile) OrElse retryCnt > 3) Then
                    Exit Do
                End If

                retryCnt = retryCnt + 1
            Loop

            If (String.IsNullOrEmpty(_generatedProfile)) Then

                'Attempt fetching the profile using the directshow api
                WriteLog(ResourceLookup.GDDczct0Cl(7952))
                _generatedProfile = CreateProfileUsingEditor(retryCount)
            End If

            profMgr = Nothing ' release the object
            ' This is the only path that raises ProfileGenerated. It carries whatever was built,
            ' which may still be empty.
            RaiseEvent ProfileGenerated(_generatedProfile)
            Return _generatedProfile
        Catch ex As Exception
            WriteLog(ex.ToString())

            WriteLog(ResourceLookup.GDDczct0Cl(8040))

            ' On any exception the profile comes from the editor instead, and ProfileGenerated is
            ' not raised.
            _generatedProfile = CreateProfileUsingEditor(retryCount)

            Return _generatedProfile
        Finally
            resManager = Nothing

            'Execute Clear action against WMV profile
            If (Not wmvProfileByString Is Nothing) Then

                wmvProfileByString.Clear()
                wmvProfileByString = Nothing
            End If

        End Try
    End Function
#End Region

#Region "FailSafe : Generate Profile For Streaming(Only)"
    ''' <summary>
    ''' Builds from _wmvProfile and the trimmed capture size. The channel setting goes through
    ''' GetNumberOfChannels before it is passed on.
    ''' </summary>
    Private Function CreateProfileUsingEditor(retryCount As Integer) As String
        Dim strProfile As String = String.Empty

        WriteLog(ResourceLookup.GDDczct0Cl(8190))

        Dim objEdit As WMProfileEditor = New WMProfileEditor(IsScreenRecording(), _wmvProfile.VideoCodecGUID, _widthCapture,
                                                        _heightCapture, _wmvProfile.VideoBitRate, _wmvProfile.VideoSmoothness,
                                                        _wmvProfile.FrameRate, _wmvProfile.KeyFrameInterval, _wmvProfile.BufferSize,
                                                        IsAudioEnabled(), _wmvProfile.AudioCodecGUID, _wmvProfile.AudioBitRate,
                                                        _wmvProfile.AudioFrequency, _wmvProfile.GetNumberOfChannels(_wmvProfile.Channels))

        strProfile = objEdit.CreateProfile(retryCount)
        WriteLog(ResourceLookup.GDDczct0Cl(8262) & _generatedProfile & ResourceLookup.GDDczct0Cl(3226))

        objEdit = Nothing

        Return strProfile
    End Function
#End Region

#Region "Logging"
    Private Sub WriteLog(data As String)
        GlobalIO.WriteLog(data)
    End Sub

    Private Sub ShowError(ex As Exception)
        GlobalIO.ShowErrorReporter(ResourceLookup.GDDczct0Cl(2834), ex)
    End Sub
#End Region

#Region "Set Microphone Identification"
    ''' <summary>
    ''' Nothing means no devices and gives False. A single volume entry counts as available only
    ''' when no S/PDIF recording device is present. Two or more entries give True.
    ''' </summary>
    Public Function CheckAudioDevicesAvailable() As Boolean

        Dim arrVolume() As Integer

        'GET A LIST OF ALL VOLUME
        arrVolume = volController.RefreshVolumes()

        ' Check sound devices
        If (arrVolume Is Nothing) Then

            WriteLog(ResourceLookup.GDDczct0Cl(8326))
            Return False

        ElseIf (arrVolume.Length = 1) Then
            WriteLog(ResourceLookup.GDDczct0Cl(8390))
            Return Not DeviceEnumerator.IsSPDIFRecordingDevicePresent()
        Else
            WriteLog(ResourceLookup.GDDczct0Cl(8484))
        End If

        Return True

    End Function
#End Region

#Region "Device Presence"
    Public Function IsDevicePresent(ByVal audioDeviceName As String, ByVal audioDeviceGuid As String) As Boolean
        Return volController.IsDevicePresent(audioDeviceName, audioDeviceGuid)
    End Function
#End Region

#Region "Get Default Audio Device Information"
    ''' <summary>
    ''' When both exist, the speaker name overrides the microphone name. strVidDevice is written
    ''' only when Devices is set; otherwise it keeps the caller's value.
    ''' </summary>
    Public Function GetDefaultCaptureDevice(ByRef strVidDevice As String) As String
        Dim audioName = String.Empty
        Dim audioGuid = String.Empty
        Dim videoDevice = String.Empty

        Dim objdevenumerator As DeviceEnumerator
        Dim objDeviceInfo As DeviceInfo

        objdevenumerator = New DeviceEnumerator()

        'Gets the DeviceInfo
        objDeviceInfo = objdevenumerator.RetrieveDefaultCaptureDevice()

        If objDeviceInfo.MicrophoneDeviceInfo IsNot Nothing AndAlso objDeviceInfo.MicrophoneDeviceInfo.Count > 0 Then
            audioName = objDeviceInfo.MicrophoneDeviceInfo(0).DeviceFriendlyName
            audioGuid = objDeviceInfo.MicrophoneDeviceInfo(0).DeviceGuid
        End If

        If objDeviceInfo.SpeakerDeviceInfo IsNot Nothing AndAlso objDeviceInfo.SpeakerDeviceInfo.Count > 0 Then
            audioName = objDeviceInfo.SpeakerDeviceInfo(0).DeviceFriendlyName
            audioGuid = objDeviceInfo.SpeakerDeviceInfo(0).DeviceGuid
        End If

        'Gets the VideoDevice info.
        If objDeviceInfo.Devices IsNot Nothing Then
            videoDevice = objDeviceInfo.Devices
            audioGuid = String.Empty
            strVidDevice = videoDevice
        End If

        Return audioName
    End Function
#End Region

#Region "Register/Unregister For Device Change Notifications"
    ''' <summary>
    ''' Does nothing without audio or before Vista. Unregistering also drops the enumerator, so the
    ''' next registration creates a fresh one.
    ''' </summary>
    Public Sub SetDeviceNotifications(register As Boolean)

        If (Not IsAudioEnabled()) Or (Not IsVistaOrLater()) Then Return

        If _objDeviceEnumerator Is Nothing Then
            _objDeviceEnumerator = New DeviceEnumerator()
        End If

        If (register) Then
            'Register Device Notifications
            _objDeviceEnumerator.RegisterDeviceNotifications()
        Else
            'Unregister Device Notifications
            _objDeviceEnumerator.UnregisterDeviceNotifications()

            _objDeviceEnumerator = Nothing
        End If
    End Sub
#End Region

#Region "Release Resources"

    ''' <summary>
    ''' Releases the VolumeController resources
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReleaseVolumeResources()

        If Not volController Is Nothing Then
            volController.ReleaseResources()

        End If

    End Sub
#End Region

#Region "Render Shortcut Video"
    Public Sub RenderAudioGraph(ByVal renderPlayback As Boolean)
        ' One VoiceRecorder is created on first use and kept for the object's life, apart from
        ' _dsRecorder. Both branches render a file from the application folder into the window set
        ' by SetWindowHandle, and the playback branch also waits 210 ms. The result overwrites
        ' _hr.
        If (IsNothing(newVoiceRecorder)) Then newVoiceRecorder = New DSRecorder.VoiceRecorder()
        Dim extension As String = IIf(renderPlayback, ResourceLookup.GDDczct0Cl(8574), ResourceLookup.GDDczct0Cl(8626))
        Dim path As String
        If (renderPlayback) Then
            path = IO.Path.Combine(Application.StartupPath, extension)
            _hr = newVoiceRecorder.RenderFile(path, Handle)

            Threading.Thread.Sleep(210)

        Else
            path = IO.Path.Combine(Application.StartupPath, extension)
            _hr = newVoiceRecorder.RenderFile(path, Handle)
        End If

        WriteLog(ResourceLookup.GDDczct0Cl(8678) & _hr)
    End Sub

#End Region

#Region "Create Temporary File"
    ''' <summary>
    ''' Creates or truncates a file at the given path plus a suffix and keeps it open in fs. Any
    ''' stream already open is closed first, so only one is ever held.
    ''' </summary>
    Private Function CreateTmpFile(ByVal fileName As String) As Integer
        If Not fs Is Nothing Then
            fs.Close()
            fs.Dispose()
            fs = Nothing
        End If

        fs = New FileStream(fileName & ResourceLookup.GDDczct0Cl(8734), FileMode.Create)
        Return 0
    End Function
#End Region

#Region "Close File"
    Private Function CloseFile() As Integer
        If Not fs Is Nothing Then
            fs.Close()
            fs.Dispose()
            fs = Nothing
        End If

        Return 0
    End Function
#End Region

#Region "Clear Resources"
    ''' <summary>
    ''' The open stream is closed before deleting, so this process does not lock its file. Each
    ''' failed delete is logged and skipped, and every path returns 0.
    ''' </summary>
    Public Function CleanupRecordingFolder() As Integer
        Dim hr As Integer = Nothing

        Try

            'Close Asyn HANDLEs
            If (Not fs Is Nothing) Then
                hr = CloseFile()
            End If

            If (hr < 0) Then
                Return hr
            End If

            'If Directory was found the delete all files and continue 
            If (Not Directory.Exists(GetStoragePath())) Then
                Return hr
            End If

            If Directory.Exists(GetStoragePath()) Then

                'Handle log file edge cases - when we don't have sufficient access rights or the files are locked by another process.
                Try

                    Dim files() As String = Directory.GetFiles(GetStoragePath())

                    For Each fileName As String In files

                        Try
                            File.Delete(fileName)

                        Catch ex As Exception
                            GlobalIO.WriteLog(ex.ToString())
                        End Try

                    Next

                Catch ex As Exception
                    GlobalIO.WriteLog(ex.ToString())

                End Try

            End If

            Return hr

        Catch ex As Exception
            GlobalIO.WriteLog(ex.ToString())
            Return hr
        End Try
    End Function
#End Region

#Region "Get Pause State of Recording "
    Public Function IsRecorderPaused() As Boolean
        Return _dsRecorder.IsRecordingPaused()
    End Function

    Public Function IsRecorderStarted() As Boolean
        Return _dsRecorder.IsRecordingStarted()
    End Function
#End Region

#Region "ReadXml"
    ''' <summary>
    ''' Read the profile details from Xml file if found
    ''' </summary>
    ''' <remarks>
    ''' This function reads the AVI profile string from XML file
    '''</remarks>
    Private Function GetAviProfile() As AVI
        ' Throws KeyNotFoundException when the selected name is not in the chosen list. There is
        ' no fallback here.
        Dim resManager As ProfileExtractor = New ProfileExtractor()
        Dim selectedAviProfile As String = objSettingsStructure.objFormatSettings.SelectedAVIProfile
        Dim aviProfile As AVI
        Dim aviProfileByString As Dictionary(Of String, AVI) = Nothing
        Dim channels As Integer = 0

        If (IsAudioEnabled()) Then
            If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1) Then
                channels = channels + 1
            End If

            If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then
                channels = channels + 1
            End If
        End If


        If (String.Compare(selectedAviProfile, ResourceLookup.GDDczct0Cl(2802), True) = 0) Then
            aviProfileByString = resManager.GetAVIProfiles(True)

        Else
            aviProfileByString = resManager.GetAVIProfiles(False)
        End If

        aviProfile = aviProfileByString.Item(selectedAviProfile)
        Return aviProfile
    End Function

    ''' <summary>
    ''' Reads the general stream duration in milliseconds; e.g. "125000" gives 125.0 seconds. A
    ''' missing value or any failure gives 0, and MediaInfo is closed in every case.
    ''' </summary>
    Public Function GetMediaDuration(ByVal filename As String) As Double
        Dim mediaInfo As New TestEngine.MediaInfoLib.MediaInfo
        Try
            mediaInfo.Open(filename)
            Dim strDuration As String = mediaInfo.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, ResourceLookup.GDDczct0Cl(8756))
            If (String.IsNullOrEmpty(strDuration)) Then Return 0.0
            Dim duration As Long = Long.Parse(strDuration)
            Return TimeSpan.FromMilliseconds(duration).TotalSeconds
        Catch ex As Exception
            Return 0
        Finally
            mediaInfo.Close()
            mediaInfo = Nothing
        End Try
    End Function

    Public Function GetLastRecordedFiles() As List(Of String)
        Return _dsRecorder.LastRecordedFile
    End Function


#End Region

#Region "WMV/AviProfile"
#Region "ReadXml"
    ''' <summary>
    ''' Read the profile details from Xml file if found
    ''' </summary>
    ''' <remarks>
    ''' This function reads the profile string from XML file
    '''</remarks>
    Private Function GetTelvozoWMVFilterBasedOnSelectedVQSlider() As WMV
        ' Both lookups fall back to the custom name and reload both lists on each pass, so the
        ' custom entries must exist or the loop does not end. Fixed values and the AVI frame rate
        ' then override the WMV entry, so only its codecs, channels and buffer size are kept.
        Dim resManager As New ProfileExtractor
        Dim selectedProfile As String = resManager.GetWMVProfileByIndex(objSettingsStructure.objFormatSettings.DefaultWMVProfile)
        Dim wmvProfileByString As Dictionary(Of String, WMV) = Nothing
        Dim selectedAviProfile As String = objSettingsStructure.objFormatSettings.SelectedAVIProfile
        Dim aviProfileByString As Dictionary(Of String, AVI) = Nothing
        Dim aviProfile As AVI = Nothing

        Try
            Do

                If (String.Compare(selectedProfile, ResourceLookup.GDDczct0Cl(2802), True) = 0) Then
                    wmvProfileByString = resManager.GetWMVProfiles(True)

                Else

                    wmvProfileByString = resManager.GetWMVProfiles(False)
                End If

                If (String.Compare(selectedAviProfile, ResourceLookup.GDDczct0Cl(2802), True) = 0) Then

                    aviProfileByString = resManager.GetAVIProfiles(True)

                Else
                    aviProfileByString = resManager.GetAVIProfiles(False)

                End If

                If wmvProfileByString.ContainsKey(selectedProfile) Then

                    _wmvProfile = wmvProfileByString.Item(selectedProfile)
                Else
                    selectedProfile = ResourceLookup.GDDczct0Cl(2802)
                    Continue Do
                End If

                If aviProfileByString.ContainsKey(selectedAviProfile) Then

                    aviProfile = aviProfileByString.Item(selectedAviProfile)
                    Exit Do
                Else
                    selectedAviProfile = ResourceLookup.GDDczct0Cl(2802)
                    Continue Do

                End If

            Loop

            _wmvProfile.FrameRate = aviProfile.FrameRate

            ' Set the video bitrate to 3000
            _wmvProfile.VideoBitRate = 3000

            ' Set the width & height here to store in the file properties
            _wmvProfile.Width = _widthCapture
            _wmvProfile.Height = _heightCapture

            ' Set the video smoothness to 85
            _wmvProfile.VideoSmoothness = 85

            ' set key frame
            _wmvProfile.KeyFrameInterval = 18

            ' Set the Audio Bit rate to 64
            _wmvProfile.AudioBitRate = 64

            ' Set the Audio Sample rate to 44KHz
            _wmvProfile.AudioFrequency = 44000

            Return _wmvProfile
        Finally
            resManager = Nothing

            'Execute Clear action against WMV profile
            If (Not wmvProfileByString Is Nothing) Then

                wmvProfileByString.Clear()
                wmvProfileByString = Nothing
            End If

        End Try
    End Function
#End Region

#Region "Get Mpeg4 Profile Name"
    ''' <summary>
    ''' Rates and audio settings come from the MPEG4 entry, and codecs come from the WMV entry. The
    ''' recorder frame rate is set as a side effect, so a call made only to read a profile still
    ''' changes the recorder.
    ''' </summary>
    Private Function GetMpeg4Or3gpFilterBasedOnSelectedVQSlider(ByVal format As ProfileManager.Formats) As ProfileManager.WMV
        Dim resManager As ProfileExtractor = New ProfileExtractor()
        Dim wmvProfileByString As Dictionary(Of String, WMV) = Nothing
        Dim selectedProfile As String = resManager.GetWMVProfileByIndex(objSettingsStructure.objFormatSettings.DefaultWMVProfile)
        Dim mpeg4ProfileByStringToSearch As String = String.Empty
        Dim mpeg4ProfileByString As Dictionary(Of String, MPEG4) = Nothing
        Dim mpeg4ProfileObjct As MPEG = Nothing

        ' Use the format parameter as required to pickup the appropriate
        ' container information 
        Select Case format
            Case ProfileManager.Formats.MPEG
                ' Set the profile search string 
                mpeg4ProfileByStringToSearch = objSettingsStructure.objFormatSettings.SelectedMPEG4Profile

                If (String.Compare(mpeg4ProfileByStringToSearch, ResourceLookup.GDDczct0Cl(2802), True) = 0) Then
                    mpeg4ProfileByString = resManager.GetMPEG4Profiles(True)

                Else
                    mpeg4ProfileByString = resManager.GetMPEG4Profiles(False)
                End If

                If mpeg4ProfileByString.ContainsKey(mpeg4ProfileByStringToSearch) Then

                    ' Store the profile information
                    mpeg4ProfileObjct = mpeg4ProfileByString.Item(mpeg4ProfileByStringToSearch)
                Else
                    mpeg4ProfileByStringToSearch = ResourceLookup.GDDczct0Cl(2802)
                    mpeg4ProfileByString = resManager.GetMPEG4Profiles(True)
                    mpeg4ProfileObjct = mpeg4ProfileByString.Item(mpeg4ProfileByStringToSearch)
                End If

        End Select


        Try

            Do
                If (String.Compare(selectedProfile, ResourceLookup.GDDczct0Cl(2802), True) = 0) Then
                    wmvProfileByString = resManager.GetWMVProfiles(True)
                Else
                    wmvProfileByString = resManager.GetWMVProfiles(False)
                End If

                If wmvProfileByString.ContainsKey(selectedProfile) Then

                    _wmvProfile = wmvProfileByString.Item(selectedProfile)
                    Exit Do
                Else
                    selectedProfile = ResourceLookup.GDDczct0Cl(2802)
                    Continue Do
                End If
            Loop

            _wmvProfile.FrameRate = mpeg4ProfileObjct.FrameRate

            ' Replace the bitrate information from the MP4 file extracted
            _wmvProfile.VideoBitRate = mpeg4ProfileObjct.VideoBitRate

            ' Store the capture width and height as the property of the file
            ' to be stored with those as the settings
            _wmvProfile.Width = _widthCapture
            _wmvProfile.Height = _heightCapture

            ' Set the video smoothness to 85
            _wmvProfile.VideoSmoothness = 85

            ' Set the keyframe value to 18
            _wmvProfile.KeyFrameInterval = 18

            ' Take the audio settings from the MP4 profile
            _wmvProfile.AudioBitRate = mpeg4ProfileObjct.AudioBitRate

            _wmvProfile.AudioFrequency = mpeg4ProfileObjct.AudioFrequency

            _wmvProfile.Channels = mpeg4ProfileObjct.Channels

            If (objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected AndAlso objSettingsStructure.objRecordingSettings.IsTimeLapse = 1 AndAlso
                  objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps <> 0) Then
                _dsRecorder.SetFramerate = objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps
                _wmvProfile.FrameRate = objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps
            ElseIf (objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected AndAlso objSettingsStructure.objRecordingSettings.IsMotionDetectionEnabled) Then
                'set fixed framerate when motion detection is selected 
                _dsRecorder.SetFramerate = 6
                _wmvProfile.FrameRate = 6
            Else
                'configure product with right framerate
                _dsRecorder.SetFramerate = _wmvProfile.FrameRate
            End If

            ' Return the object to the caller
            Return _wmvProfile

        Finally
            resManager = Nothing

            'Execute Clear action against WMV profile
            If (Not wmvProfileByString Is Nothing) Then

                wmvProfileByString.Clear()
                wmvProfileByString = Nothing
            End If

            'Execute Clear action against Mpeg4 profile
            If (Not mpeg4ProfileByString Is Nothing) Then

                mpeg4ProfileByString.Clear()
                mpeg4ProfileByString = Nothing
            End If

        End Try
    End Function

#End Region

    ' Get WMV Profile Name UsingVQSlider
    Private Function GetWMVProfileNameUsingVQSlider(ByVal wmvObj As WMV, ByVal bStreaming As Boolean, retryCount As Integer) As String

        ' Create a string builder object
        Dim log As New StringBuilder
        Try
            log.Append(ResourceLookup.GDDczct0Cl(8776))

            ' Here the Video9 to Video8 GUID switch applies whether or not audio is recorded.
            If CodecExtractor.ReturnCodecIsVideo9(wmvObj.VideoCodec) Then

                wmvObj.VideoCodecGUID = New Guid(CodecExtractor.ReturnVideo8GUIDString())
                log.Append(String.Format(ResourceLookup.GDDczct0Cl(9032), ResourceLookup.GDDczct0Cl(3226)))
            End If

            'Enable Boost performance for Screen Codecs
            If (ProfileManager.CodecExtractor.ReturnIsScreenCodec(wmvObj.VideoCodec)) Then
                _dsRecorder.BoostPerformance = True
                log.Append(String.Format(ResourceLookup.GDDczct0Cl(9092), ResourceLookup.GDDczct0Cl(3226)))
            Else
                _dsRecorder.BoostPerformance = False
                log.Append(String.Format(ResourceLookup.GDDczct0Cl(9154), ResourceLookup.GDDczct0Cl(3226)))
            End If


            ' If we are capturing screen capturing bits then DO NOT disturb the value 
            ' set in INI for frame rate
            If (Not _measureRecommendedSettings) Then

                If (objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected AndAlso objSettingsStructure.objRecordingSettings.IsTimeLapse = 1 AndAlso
                    objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps <> 0) Then
                    _dsRecorder.SetFramerate = objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps
                    wmvObj.FrameRate = objSettingsStructure.objRecordingSettings.TimeLapsePlaybackFps
                ElseIf (objSettingsStructure.objRecordingSettings.IsAdvancedOptionsSelected AndAlso objSettingsStructure.objRecordingSettings.IsMotionDetectionEnabled) Then
                    'set fixed framerate when motion detection is selected 
                    _dsRecorder.SetFramerate = 6
                    wmvObj.FrameRate = 6
                Else
                    'configure product with right framerate
                    _dsRecorder.SetFramerate = wmvObj.FrameRate
                End If
            End If

            profMgr = New ProfileManager.GenerateProfile(wmvObj)
            Dim retryCnt As Integer = 1
            Do

                log.Append(String.Format(ResourceLookup.GDDczct0Cl(9218), ResourceLookup.GDDczct0Cl(3226)))
                _generatedProfile = profMgr.CreateProfile(bStreaming,
                _widthCapture,
                _heightCapture, IsAudioEnabled(), retryCount)

                If (Not _isInitialCalled) Then
                    _isInitialCalled = True
                    _generatedProfile = profMgr.CreateProfile(bStreaming,
                    _widthCapture,
                    _heightCapture, IsAudioEnabled(), retryCount)
                End If

                log.Append(String.Format(ResourceLookup.GDDczct0Cl(9264), _generatedProfile, ResourceLookup.GDDczct0Cl(3226)))

                WriteLog(profMgr.GetLog())

                ' Only Nothing counts as a failure here. An empty string ends the retries at once
                ' and then goes to the WMProfileEditor fallback below.
                If (Not _generatedProfile Is Nothing OrElse retryCnt > 3) Then
                    Exit Do
                End If

                retryCnt = retryCnt + 1

            Loop

            If (String.IsNullOrEmpty(_generatedProfile)) Then

                'Attempt fetching the profile using the directshow api
                Dim wmvProf As WMProfileEditor = New WMProfileEditor(bStreaming,
                                             wmvObj.VideoCodecGUID,
                                             _widthCapture,
                                             _heightCapture,
                                             wmvObj.VideoBitRate,
                                             wmvObj.VideoSmoothness,
                                             wmvObj.FrameRate,
                                             wmvObj.KeyFrameInterval,
                                             wmvObj.BufferSize,
                                             IsAudioEnabled(),
                                             wmvObj.AudioCodecGUID,
                                             wmvObj.AudioBitRate,
                                             wmvObj.AudioFrequency,
                                             wmvObj.Channels)
                _generatedProfile = wmvProf.CreateProfile(retryCount)

                wmvProf = Nothing
            End If

            profMgr = Nothing
            RaiseEvent ProfileGenerated(_generatedProfile)
            Return _generatedProfile
        Catch ex As Exception
            WriteLog(ex.ToString())
            WriteLog(ResourceLookup.GDDczct0Cl(8040))

            WriteLog(ResourceLookup.GDDczct0Cl(9310))
            Dim wmvProf As WMProfileEditor = New WMProfileEditor(bStreaming,
                                                wmvObj.VideoCodecGUID,
                                                _widthCapture,
                                                _heightCapture,
                                                wmvObj.VideoBitRate,
                                                wmvObj.VideoSmoothness,
                                                wmvObj.FrameRate,
                                                wmvObj.KeyFrameInterval,
                                                wmvObj.BufferSize,
                                                IsAudioEnabled(),
                                                wmvObj.AudioCodecGUID,
                                                wmvObj.AudioBitRate,
                                                wmvObj.AudioFrequency,
                                                wmvObj.Channels)
            _generatedProfile = wmvProf.CreateProfile(retryCount)

            wmvProf = Nothing

            WriteLog(ResourceLookup.GDDczct0Cl(9388))

            Return _generatedProfile
        Finally
            log = Nothing
        End Try
    End Function
#End Region

#Region "Show MessageBox"
    ''' <summary>
    ''' Show a message box owned by the recording window
    ''' </summary>
    ''' <param name="Text">
    ''' A <see cref="System.String"/>Message to display
    ''' </param>
    ''' <param name="Caption">
    ''' A <see cref="System.String"/>Caption to display
    ''' </param>
    ''' <param name="MessageBoxButtons">
    ''' Buttons to display in the message box
    ''' </param>
    ''' <param name="MessageBoxIcon">
    ''' A <see cref="MessageBoxIcon"/>Icon parameter required for the Messagebox to display
    ''' </param>
    ''' <param name="MessageBoxDefaultButton">
    ''' A <see cref="MessageBoxDefaultButton"/>Default button of the message box
    ''' </param>
    ''' <returns>
    ''' A value representing the result of the user action performed from the
    ''' arguments MessageBoxButtons.
    ''' </returns>
    Private Function ShowMessage(Text As String, Caption As String, MessageBoxButtons As System.Windows.Forms.MessageBoxButtons, MessageBoxIcon As System.Windows.Forms.MessageBoxIcon, Optional ByVal MessageBoxDefaultButton As System.Windows.Forms.MessageBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button1) As DialogResult

        'checking messagebox default button not null 
        If (Not IsNothing(MessageBoxDefaultButton)) Then
            ' Populate the message box with default button
            Return UtilityClasses.MessageBoxExLib.MessageBoxExWrapper.Show(Me, Text, Caption, MessageBoxButtons, MessageBoxIcon, MessageBoxDefaultButton)

        Else

            ' Populate the message box without default button
            Return UtilityClasses.MessageBoxExLib.MessageBoxExWrapper.Show(Me, Text, Caption, MessageBoxButtons, MessageBoxIcon)
        End If
    End Function
#End Region

#Region "Options"
    ''' <summary>
    ''' Resets the audio flag from RecordAudio, replacing any change made by SetupAudioInputDevice.
    ''' Returns one profile, or two when audio is on and both devices are selected.
    ''' </summary>
    Public Function GetRecordingFileNames() As List(Of String)

        Dim profiles As New List(Of String)

        _isAudioRecordingSelected = IIf(objSettingsStructure.objRecordingSettings.RecordAudio = 1, True, False)

        Dim channels As Integer = Nothing
        ' Count the selected audio devices
        If (IsAudioEnabled()) Then
            If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1) Then
                channels = channels + 1
            End If

            If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then
                channels = channels + 1
            End If
        End If

        ' Now Generate Profile Name against each device
        Dim strProfile As String = GetWMVProfileNameObtainedByIndex(True, 1)
        profiles.Add(strProfile)

        ' If channel selected is dual try generating a custom WMV profile for second audio 
        ' device
        If ((IsAudioEnabled()) AndAlso channels = 2) Then
            strProfile = GetWMVProfileNameObtainedByIndex(False, 1)
            profiles.Add(strProfile)
        End If

        Return profiles
    End Function

    Public Function GetCustomAudioFileNames() As List(Of String)

        Dim profiles As New List(Of String)
        Dim strProfile As String = String.Empty

        ' Nothing in this class clears this flag once it is set. Later profile builds may
        ' therefore take recommended audio values and skip the frame-rate and boost setup.
        _measureRecommendedSettings = True

        If objSettingsStructure.objRecordingSettings.RecordAudio = 0 Then
            _isAudioRecordingSelected = False
        Else
            _isAudioRecordingSelected = True
        End If


        ' Two profiles are built only when both devices are selected, even with audio off.
        If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1 AndAlso objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1) Then
            ' Add the microphone profile to the list
            strProfile = GetWMVProfileNameObtainedByIndex(True, 1)
            profiles.Add(strProfile)

            ' Add the speaker profile to the list
            strProfile = GetWMVProfileNameObtainedByIndex(False, 1)
            profiles.Add(strProfile)
        Else

            ' Add only the microphone recording profile
            strProfile = GetWMVProfileNameObtainedByIndex(True, 1)
            profiles.Add(strProfile)
        End If

        Return profiles
    End Function
#End Region

    Public Function GetWorkingFolder() As String
        Return objSettingsStructure.objFileSaveSettings.WorkingFolder
    End Function

#Region "Get Recommended Audio Settings For DShow Recording"

    Private Structure AudioFormatInfo
        Public AudioChannel As Integer
        Public AudioBitRate As Integer
        Public AudioSampleRate As Integer
    End Structure

    ''' <summary>
    ''' Each format string is split into bit rate, sample rate in kHz and channel name, and only
    ''' entries with the profile's channel count are kept. The entry that matches the profile's
    ''' frequency and bit rate is not returned itself; a neighbour is. When the match is at index 0,
    ''' index 1 is returned, but only if at least three entries exist; otherwise the search goes on.
    ''' A match at any other index returns the entry before it, e.g. a match at index 2 returns
    ''' index 1. With no match a zeroed structure comes back, and the caller treats that as "none
    ''' found".
    ''' </summary>
    Private Function GetRecommendedAudioSettingsForRecording(ByVal wmvObject As WMV) As AudioFormatInfo

        Dim audioFound As AudioFormatInfo
        Dim AudioFormatList As List(Of String)

        AudioFormatList = ProfileManager.CodecExtractor.GetWMVAudioFormats(wmvObject.AudioCodec, True, True)
        Dim AudioDetailList As New List(Of AudioFormatInfo)
        Dim tmpAudioFound As AudioFormatInfo
        Dim audioStringArray As String()
        Dim delimiters As String() = New String() {ResourceLookup.GDDczct0Cl(9512), ResourceLookup.GDDczct0Cl(9526)}
        Dim count As Integer

        For count = 0 To AudioFormatList.Count - 1
            audioStringArray = AudioFormatList(count).Trim().Split(delimiters, StringSplitOptions.None)
            If (wmvObject.GetChannelID(audioStringArray(2).Trim()) = wmvObject.Channels) Then
                audioFound.AudioBitRate = CLng(audioStringArray(0).Trim())
                ' A fractional kHz value is rounded when it is stored in this Integer field.
                audioFound.AudioSampleRate = CDbl(audioStringArray(1).Trim())
                audioFound.AudioChannel = CLng(wmvObject.GetChannelID(audioStringArray(2).Trim()))
                AudioDetailList.Add(audioFound)
            End If
        Next

        Dim index As Integer
        For index = 0 To AudioDetailList.Count - 1
            tmpAudioFound = AudioDetailList(index)
            If ((tmpAudioFound.AudioSampleRate * 1000) = wmvObject.AudioFrequency) Then
                If (tmpAudioFound.AudioBitRate = wmvObject.AudioBitRate) Then
                    If (index = 0) Then
                        index = index + 1
                        If (index < AudioDetailList.Count - 1) Then
                            Return AudioDetailList(index)
                        End If
                    ElseIf (index <= AudioDetailList.Count - 1) Then
                        index = index - 1
                        Return AudioDetailList(index)
                    End If
                End If
            End If
        Next
        ' Return default value if settings are not found
        Return Nothing
    End Function

#End Region

#Region "Layered Window Capture"
    ''' <summary>
    ''' While recording, keeps layered-window capture opposite to DWM composition: on when
    ''' composition is off, off when it is on. Acts only on Vista and later, with translucent
    ''' capture enabled, and only when the state differs.
    ''' </summary>
    Public Sub UpdateLayeredWindowCapture()
        If (Not _isVistaOrLater) Then Return

        If (IsRecorderStarted() AndAlso objSettingsStructure.objRecordingSettings.CaptureTranslucentWindow = 1) Then

            'Check whether functionality should be enabled or disabled
            If (Interop.NativeMethods.DwmIsCompositionEnabled() AndAlso _dsRecorder.IsCaptureLayeredWindowsEnabled() = 1) Then

                'disabled capture layered windows
                _dsRecorder.EnableDisableCaptureLayeredWindows(0)
            ElseIf (Not Interop.NativeMethods.DwmIsCompositionEnabled() AndAlso _dsRecorder.IsCaptureLayeredWindowsEnabled() = 0) Then

                'Enabled capture layered window
                _dsRecorder.EnableDisableCaptureLayeredWindows(1)
            End If

        End If
    End Sub
#End Region


#Region "Implementing IDisposable Interface"
    ' variable holding the flag whether the object is disposed or not
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Only the managed path releases anything. The flag is set in both cases, so a second call
    ''' does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                If _dsRecorder IsNot Nothing Then
                    _dsRecorder.Dispose()
                End If
                If newVoiceRecorder IsNot Nothing Then
                    newVoiceRecorder.Dispose()
                End If

                ' Unregister device notifications
                If _objDeviceEnumerator IsNot Nothing Then
                    SetDeviceNotifications(False)
                End If

                ReleaseVolumeResources()
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "DSRecorder Event Handlers"

    ' Event raised when recording is cancelled
    Private Sub _dsRecorder_OnCancel() Handles _dsRecorder.OnCancel

        ' Unregister device notifications
        SetDeviceNotifications(False)
        ' Device notifications are unregistered before listeners hear of the cancel.
        RaiseEvent RecordingCancelled(_dsRecorder.LastRecordedFile)
    End Sub

    ''' <summary>
    ''' Only the local flags are reset; no event reaches the application.
    ''' </summary>
    Private Sub _dsRecorder_OnError() Handles _dsRecorder.OnError

        'Recording has been Stopped
        IsRecordingStarted = False

        'Recording is no longer paused
        IsRecordingPaused = False
    End Sub

    Private Sub _dsRecorder_OnRecordingPaused() Handles _dsRecorder.OnRecordingPaused

        'Recording has been paused
        IsRecordingPaused = True

        RaiseEvent RecordingPaused()
    End Sub

    Private Sub _dsRecorder_OnRecordingResumed() Handles _dsRecorder.OnRecordingResumed

        ' Recording has been resumed
        IsRecordingPaused = False

        RaiseEvent RecordingResumed()

    End Sub

    Private Sub _dsRecorder_OnRecordingStarted(ByVal fileName As String) Handles _dsRecorder.OnRecordingStarted

        ' raised whenever the recording is started
        IsRecordingStarted = True
        RaiseEvent RecordingStarted(fileName)

    End Sub

    Private Sub _dsRecorder_OnRecordingStopped(fileNameList As System.Collections.Generic.List(Of String), status As Boolean) Handles _dsRecorder.OnRecordingStopped

        ' Recording has been Stopped
        IsRecordingStarted = False
        ' Before Vista, the saved capture line is reselected before listeners are told.
        RestoreMicrophoneLine()

        ' Unregister device notifications
        SetDeviceNotifications(False)

        ' Listeners always receive True for both flags.
        RaiseEvent RecordingStopped(fileNameList, True, True)
    End Sub

    Private Sub _dsRecorder_OnWriteLog(ByVal data As String) Handles _dsRecorder.OnWriteLog
        GlobalIO.WriteLog(data)

    End Sub

    Private Sub _dsRecorder_ScreenMonitoringStarted() Handles _dsRecorder.ScreenMonitoringStarted
        RaiseEvent ScreenMonitoringStarted()
    End Sub

    Private Sub _dsRecorder_ScreenMonitoringStopped() Handles _dsRecorder.ScreenMonitoringStopped
        RaiseEvent ScreenMonitoringStopped()
    End Sub

#End Region

#Region "Profile Manager Event Handlers"
    Private Sub profMgr_WriteLog(ByVal data As String) Handles profMgr.WriteLog
        GlobalIO.WriteLog(data)
    End Sub

    Private Sub profMgr_ShowErrorReporter(ByVal ex As Exception) Handles profMgr.ShowErrorReporter

        ' Log the error detail in the log file
        GlobalIO.ShowErrorReporter(ResourceLookup.GDDczct0Cl(3028), ex)
    End Sub
#End Region

#Region "_objDeviceEnumerator_DeviceChangeNotification handler"

    '' triggered when a current Default device is changed
    Private Sub _objDeviceEnumerator_NotifyDefaultDeviceChanged(flow As CoreAudio.IMMDeviceEnumeratorClass.EDataFlow, role As CoreAudio.IMMDeviceEnumeratorClass.ERole, defaultDeviceID As AudioTunningWizard.DeviceDetails) Handles _objDeviceEnumerator.NotifyDefaultDeviceChanged
    End Sub

    Private Sub _objDeviceEnumerator_NotifyDeviceAdded(ByVal deviceToAdd As DeviceDetails) Handles _objDeviceEnumerator.NotifyDeviceAdded
    End Sub

    Private Sub _objDeviceEnumerator_NotifyDeviceRemoved(ByVal deviceToRemove As DeviceDetails) Handles _objDeviceEnumerator.NotifyDeviceRemoved
    End Sub

    Private Sub _objDeviceEnumerator_NotifyDeviceStateChanged(ByVal deviceInfo As DeviceDetails, ByVal deviceState As CoreAudio.DeviceStates) Handles _objDeviceEnumerator.NotifyDeviceStateChanged

        ' Check whether we are recording audio or not
        If (Not IsAudioEnabled()) Or (Not IsVistaOrLater()) Then Return

        ' If Speaker is being recorded and speaker device got disabled alert the user
        If (objSettingsStructure.objRecordingSettings.IsSpeakerSelected = 1 AndAlso CheckIfSpeakerDeviceIsDisabled(deviceInfo, deviceState)) Then

            ' Raise the event handler indicating no audio device is available
            RaiseEvent AudioDeviceChanged()
        End If

        If (objSettingsStructure.objRecordingSettings.IsMicroPhoneSelected = 1 AndAlso CheckIfMicDeviceIsDisabled(deviceInfo, deviceState)) Then

            ' Raise the event handler indicating no audio device is available
            RaiseEvent AudioDeviceChanged()
        End If

    End Sub

    ''' <summary>
    ''' Only render devices leaving the active state count, and only when no default playback device
    ''' remains.
    ''' </summary>
    Private Function CheckIfSpeakerDeviceIsDisabled(ByVal deviceInfo As AudioTunningWizard.DeviceDetails, ByVal deviceState As CoreAudio.DeviceStates) As Boolean
        Dim emptyDeviceInfo As New AudioDeviceInfo

        ' Perform this function for speaker only when Speaker is being recorded
        If (deviceInfo.DeviceType <> CoreAudio.IMMDeviceEnumeratorClass.EDataFlow.eRender OrElse deviceState = CoreAudio.DeviceStates.DeviceStateActive) Then Return False

        ' Check whether deafult playback device is present or not
        Return (_objDeviceEnumerator.RetrieveDefaultPlaybackDevice() = emptyDeviceInfo)
    End Function

    ' Validate whether the microphone device is disabled or not
    Private Shared Function CheckIfMicDeviceIsDisabled(deviceInfo As DeviceDetails, deviceState As CoreAudio.DeviceStates) As Boolean
        ' Local class variable declaration
        Dim modAppSettings As Globals.Globals.RecordingSettings = objSettingsStructure.objRecordingSettings

        ' check whether the device info is same as the selected microphone device info
        If (String.Compare(deviceInfo.DeviceName, modAppSettings.MicroPhoneName, True) <> 0 OrElse
           String.Compare(deviceInfo.DeviceGuid, modAppSettings.MicrophoneGUID, True) <> 0) Then

            ' Device to be removed is not same as the current selected one
            Return False
        End If

        ' IMP part is whether the device state is being set as STATE ACTIVE 
        ' if YES then DO NOT perform the REMOVE_DEVICE operation
        ' if NO then perform the REMOVE_DEVICE operations
        If (deviceState <> CoreAudio.DeviceStates.DeviceStateActive) Then
            ' Name and GUID must both match the selected microphone, ignoring case. Any state
            ' other than active counts as disabled.
            Return True
        End If

        ' Microphone device is active so DO NOT PERFORM THE REMOVE_DEVICE OPERATION
        Return False
    End Function

#Region "_objDeviceEnumerator_PropertyNotify handler"
    Private Sub _objDeviceEnumerator_NotifyPropertyValueChanged(ByVal deviceInfo As AudioTunningWizard.DeviceDetails, ByVal key As CoreAudio.ImmNotificationClientClass.PROPERTYKEY) Handles _objDeviceEnumerator.NotifyPropertyValueChanged
        '' triggered when a property is changed, for example triggers when a device
        '' is identified as speaker / microphone

        If (key.Pid = 2) Then
            ' Whenever the device is seen as usable or not usable it will modify this PID and therefore this notification will be fired
            ' from the DeviceEnumerators
            Return
        End If
    End Sub
#End Region

#End Region

#Region "Select Language"
    Private Function GetApplicationLanguage() As String
        Dim strLanguage As String = String.Empty

        ' English uses a fixed code. Every other language reports the current thread culture's
        ' three-letter Windows name.
        Select Case Globals.Globals.selectedLanguage
            Case Globals.Globals.Language.English
                strLanguage = ResourceLookup.GDDczct0Cl(9538)
            Case Else

                'set the language
                Dim newLang As New System.Globalization.CultureInfo(ResourceLookup.GDDczct0Cl(9548))
                strLanguage = System.Threading.Thread.CurrentThread.CurrentCulture.ThreeLetterWindowsLanguageName

        End Select

        Return strLanguage
    End Function
#End Region
#End Region
End Class
End Namespace
