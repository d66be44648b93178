#Region "IMPORTS"
Imports DirectShowLib
Imports DirectShowLib.DES
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

#End Region

Namespace DSRecorder

''' <summary>
''' Abstract base for recorders. It holds every capture and effect setting as protected state and
''' builds a DirectShow graph from a screen-capture source and one or more audio input filters. It
''' then drives that graph through run, pause, resume, stop and cancel, and reuses the same graph
''' fields to play a file back. Settings are read only when ConstructCaptureGraph runs, so they must
''' be set first; the Change* methods push a few values to the live capture filter afterwards.
''' CleanUpGraph releases the graph objects and is called by Dispose and by both RenderFile
''' overloads.
''' </summary>
Public MustInherit Class BaseRecorder
    Implements IDisposable

#Region "dec region"
#Region "protected_declaration_variables"

    ''' <summary>
    ''' used to pass to configure asf writer for configuring profile file (.prx) as per user settings
    ''' </summary>
    Protected _prxFilePath As String
    ''' <summary>
    ''' asf writer profile path for 2nd audio device
    ''' </summary>
    Protected _prxPath2ndAudioDevice As String

    ''' <summary>
    ''' ConstructCaptureGraph reads both flags to decide which sources go into the graph. Video is
    ''' on and audio off unless a caller changes them. ConfigureVideoSettings also reads them and
    ''' turns on force pausing when only video is captured.
    ''' </summary>
    Protected _enableAudioCapturing As Boolean = False
    Protected _enableVideoCapturing As Boolean = True

    ''' <summary>
    ''' These format choices are kept for derived recorders. In this class only the video format is
    ''' read, by StartRecording, where WEBM skips the stop-and-run restart done for two audio
    ''' devices.
    ''' </summary>
    Protected _selectedOutputAudioFormat As AudioFormats
    Protected _selectedOutputVideoFormat As VideoFormats
    ''' <summary>
    ''' SearchDevice matches these names against the system's audio input devices. Position i in
    ''' this list also selects volume i in _listOfVolumeLevels and, on Windows 2000, sample grabber
    ''' i. CleanUpGraph clears and drops the list, so it has to be set again before each new capture
    ''' graph.
    ''' </summary>
    Protected _audioCaptureDevices As List(Of String)
    ''' <summary>
    ''' AddOutputFileToList creates this list on first use, so it stays Nothing until a file is
    ''' added. LastRecordedFile and GetRecordedFileList both hand out this same list object.
    ''' </summary>
    Protected _outputFileList As List(Of String)
    Protected _videoCaptureDevice As String
    Protected _outputFileName As String
    Protected _storagePath As String
    ''' <summary>
    ''' GetOutputFilename and ReturnUniqueFileName fall back to this folder whenever _storagePath is
    ''' Nothing or empty.
    ''' </summary>
    Protected _defaultStoragePath As String = System.IO.Path.GetTempPath()
    Protected _defaultFileName As String
    Protected _defaultAudioFileName As String
    ''' <summary>
    ''' Shared scratch for the last HRESULT. Nearly every method in this class writes it, so its
    ''' value means something only right after the call that set it.
    ''' </summary>
    Protected hr As Integer = 0
    ''' <summary>
    ''' An all-zero Rectangle means no region was chosen. ConfigureVideoSettings then skips
    ''' put_Region, and ChangeLocation and ChangeRecordingRegionSize do nothing. The overlay
    ''' placement code divides this region's width and height by percentages and alignments.
    ''' </summary>
    Protected _recordingRegion As Rectangle = New Rectangle()
    ''' <summary>
    ''' ConfigureVideoSettings passes the frame rate to the capture filter only when it is above
    ''' zero.
    ''' </summary>
    Protected _videoCapturingFramerate As Integer = 0
    ''' <summary>
    ''' This is only the requested layered-window capture. ConfigureVideoSettings still sends 0 when
    ''' DWM composition is enabled on Vista or later.
    ''' </summary>
    Protected _captureLayeredWindow As Boolean = True
    ''' <summary>
    ''' When False, ConfigureVideoSettings calls put_CaptureMouse(False); when True it makes no call
    ''' and leaves the filter's own setting.
    ''' </summary>
    Protected _captureMouse As Boolean = True
    ''' <summary>
    ''' When False, ConfigureVideoSettings sends put_TrailVersion(False). When True, it passes the
    ''' tag text to the filter instead, if one was set.
    ''' </summary>
    Protected _isTrailVersion As Boolean = True
    Protected _tagText As String = String.Empty
    Protected _displayTagText As Boolean = False
    Protected _propertySetter As IPropertySetter
    Protected _mp3PropertySetter As IPropertySetter
    ''' <summary>
    ''' Peak detection drives two things: StopRecording raises NoAudioSampleReceived, and the
    ''' Windows 2000 audio path adds per-device sample grabbers that raise AudioSampleReceived.
    ''' </summary>
    Protected _detectAudioPeak As Boolean = False

    ''' <summary>
    ''' When True, ConfigureVideoSettings sends put_BoostPerformance(1). It later sends the
    ''' BoostScreenRecordingPerformance byte through that same call.
    ''' </summary>
    Protected _boostPerformance As Boolean = False
    Protected _displayBackRec As Boolean = True

    ''' <summary>
    ''' value representing state of highlight  mouse enabled/disabled state
    ''' </summary>

    Protected _enableMouseHighlight As Boolean = False

    ''' <summary>
    ''' Represent mouse highlight value
    ''' </summary>

    Protected _mouseHighlightSize As Integer = 0

    ''' <summary>
    ''' Represent mouse opacity value.
    ''' </summary>
    Protected _mouseOpacity As Integer = -1

    ''' <summary>
    ''' Represent mouse cursor handle.
    ''' </summary>
    Protected _cursorHandle As IntPtr

    ''' <summary>
    ''' Shapes are cast to Integer before they go to the filter. The left and right click shapes are
    ''' also reused as their button-down highlight shapes.
    ''' </summary>
    Protected _mouseHighlightShape As MOUSEEFFECTSHAPE = MOUSEEFFECTSHAPE.MOUSEEFFECTSHAPE_CIRCLE
    Protected _mouseRightClickShape As MOUSEEFFECTSHAPE = MOUSEEFFECTSHAPE.MOUSEEFFECTSHAPE_CIRCLE
    Protected _mouseLeftClickShape As MOUSEEFFECTSHAPE = MOUSEEFFECTSHAPE.MOUSEEFFECTSHAPE_CIRCLE
    ''' <summary>
    ''' used for the border width-the default width of the border line for right click is the mouse weel width.For left click ,the deafault border width is 1
    ''' </summary>
    Protected _mouseLeftClickBorderWidth As Integer

    ''' <summary>
    ''' Variable to  hold the red color compt for mouse highlight
    ''' </summary>
    Protected _MouseHightLightRed As Integer
    ''' <summary>
    ''' Variable to  hold the blue color compt for mouse highlight
    ''' </summary>
    Protected _MouseHightLightBlue As Integer
    ''' <summary>
    ''' Variable to  hold the green color compt for mouse highlight
    ''' </summary>
    Protected _MouseHightLightGreen As Integer
    ''' <summary>
    ''' Variable to  hold the red color compt for mouse right click
    ''' </summary>
    Protected _MouseRightClickRed As Integer
    ''' <summary>
    ''' Variable to  hold the blue color compt for mouse right click
    ''' </summary>
    Protected _MouseRightClickBlue As Integer
    ''' <summary>
    ''' Variable to  hold the green color compt for mouse right click
    ''' </summary>
    Protected _MouseRightClickGreen As Integer

    ''' <summary>
    ''' variable for redcolor compt for mouse left click
    ''' </summary>
    Protected _MouseLeftClickRed As Integer
    ''' <summary>
    ''' variable for blue color for mouse left click
    ''' </summary>
    Protected _MouseLeftClickBlue As Integer
    ''' <summary>
    ''' variable for green color for mouse left click
    ''' </summary>
    Protected _MouseLeftClickGreen As Integer


    ''' <summary>
    ''' store the value which is used to determine the volume for each audio device
    ''' </summary>
    Protected _listOfVolumeLevels As List(Of Integer)

    ''' <summary>
    ''' value representing state of the mouse right click shape enabled/disabled state
    ''' </summary>
    Protected _enableMouseRightClick As Boolean

    ''' <summary>
    ''' value representing state of the mouse left click shape enabled/disabled state
    ''' </summary>
    Protected _enableMouseLeftClick As Boolean

    ''' <summary>
    ''' value representing mouse right click size
    ''' </summary>
    Protected _mouseRightClickSize As Integer = 16

    ''' <summary>
    ''' value representing mouse boorder
    ''' </summary>
    Protected _mouseRightClickBorderSize As Integer = 1

    ''' <summary>
    ''' value representing mouse left click size
    ''' </summary>
    Protected _mouseLeftClickSize As Integer = 16

    ''' <summary>
    ''' value represent mouse left click border Size
    ''' </summary>
    Protected _mouseLeftClickBorderSize As Integer


    Protected _mouseLeftButtonDownHighlightSize As Integer

    Protected _mouseRightButtonDownHighlightSize As Integer


    ''' <summary>
    ''' value representing mouse right click box border width
    ''' </summary>
    Protected _mouseRightClickBorderWidth As Integer = 1


    Protected _mouseLeftClickColor As Integer

    ''' <summary>
    ''' Left button-down highlight colour. The setter rejects the whole triple if any part is
    ''' outside 0 to 255. The values reach the filter in InitializeVideoSettings and
    ''' ConfigureCaptureMouseLeftClick.
    ''' </summary>
    Protected _mouseLeftButtonDownHighlightColorRed As Integer
    Protected _mouseLeftButtonDownHighlightColorGreen As Integer
    Protected _mouseLeftButtonDownHighlightColorBlue As Integer

    ''' <summary>
    ''' Right button-down highlight colour, under the same 0 to 255 rule. InitializeVideoSettings
    ''' and ConfigureCaptureMouseRightClick send it to the filter.
    ''' </summary>
    Protected _mouseRightButtonDownHighlightColorRed As Integer
    Protected _mouseRightButtonDownHighlightColorGreen As Integer
    Protected _mouseRightButtonDownHighlightColorBlue As Integer


    ''' <summary>
    ''' flags that denote whether to display  time or not on the output file
    ''' </summary>
    Protected _enableDateTimeOverlay As Boolean


    ''' <summary>
    ''' variables which set the date time format to be used
    ''' </summary>
    Protected _selectedDateTimeFormat As DateTimeFormat = DateTimeFormat.DATE
    ''' <summary>
    ''' ConfigureCaptureAudioDevice sets this when the OS version is 5.0 and routes audio setup to
    ''' ConfigureCaptureAudioDeviceWin2000.
    ''' </summary>
    Protected IsRunningOn2000 As Boolean = False

    ''' <summary>
    ''' BoostScreenRecordingPerformance stores this as a Byte. Its setter converts with CByte, so
    ''' values outside 0 to 255 throw OverflowException there rather than being clipped.
    ''' </summary>
    Protected _BoostScreenRecordingPerformance As Byte

    ''' <summary>
    ''' ConfigureVideoSettings passes this to the filter as a new CoTaskMem string, and only when it
    ''' is not empty.
    ''' </summary>
    Protected _elapsedTimeString As String = String.Empty
    ''' <summary>
    ''' A locale name that ConfigureVideoSettings passes through put_Locale when it is not empty.
    ''' </summary>
    Protected _applicationLocaleLanguage As String = String.Empty

    Public WebmProfileSettings As Dictionary(Of String, String)

    Public FrameRate As Integer, VideoBitRate As Integer, AudioBitRate As Integer, AudioSampleRate As Integer, AudioChannels As Integer


    ''' <summary>
    ''' ConstructCaptureGraph or RenderFile creates these graph objects and CleanUpGraph releases
    ''' them. _graphBuilder is replaced for every new capture or playback graph. _audioCaptureFilter
    ''' ends up holding only the last audio device added, because the device loop overwrites it.
    ''' </summary>
    Protected _captureGraphBuilder As ICaptureGraphBuilder2 = Nothing
    Protected _graphBuilder As IGraphBuilder = Nothing
    Protected _audioCaptureFilter As IBaseFilter = Nothing
    Protected _videoCaptureFilter As IBaseFilter = Nothing
    Protected _audioVideoMuxer As IBaseFilter = Nothing

    ''' <summary>
    ''' StartRecording or RenderFile takes this from _graphBuilder. Pause, resume, stop and cancel,
    ''' for both recording and playback, all act through it.
    ''' </summary>
    Protected _mediaControlObj As IMediaControl = Nothing
    ''' <summary>
    ''' Only RenderFile sets this. It points the graph's notifications at a window with
    ''' WM_GRAPHNOTIFY and hands the interface out through OnRenderingStarted.
    ''' </summary>
    Protected _mediaEvent As IMediaEventEx = Nothing
    Protected _fileSinkObj As WindowsMediaLib.IWMWriterFileSink2 = Nothing
    ''' <summary>
    ''' Used only inside GetRecordedFileDuration, which fills it from a throwaway graph and releases
    ''' it before a successful return.
    ''' </summary>
    Protected _mediaSeekingObj As IMediaSeeking = Nothing
    ''' <summary>
    ''' The capture filter's settings interface, obtained by casting _videoCaptureFilter. Every
    ''' effect, overlay and region call goes through it.
    ''' </summary>
    Protected _videoSettings As IDSScreenCaptureSettings = Nothing
    ''' <summary>
    ''' Holds one grabber per audio device on the Windows 2000 path when peak detection is on. Its
    ''' indexes match positions in _audioCaptureDevices.
    ''' </summary>
    Protected _sampleGrabberObj As List(Of ISampleGrabber)
    ''' <summary>
    ''' StartRecording sets _isRecording, PauseRecording moves it to _isRecordingPaused,
    ''' ResumeRecording moves it back, and StopRecording or CancelRecording end it. Each public
    ''' method checks these flags first, so a call in the wrong state returns 0 and does nothing.
    ''' </summary>
    Protected _isRecording As Boolean = False
    Protected _isRecordingStopped As Boolean = False
    Protected _isRecordingPaused As Boolean = False

    ''' <summary>
    ''' used for detecting whether renderfile is called from this class or completed by other sources
    ''' </summary>
    Private _isRendering As Boolean = False
    ''' <summary>
    ''' used for detecting whether renderingstopped is called from this class or other sources
    ''' </summary>
    Private _isRenderingStopped As Boolean = True
    ''' <summary>
    ''' Set True once a capture source is configured, and False when a device lookup or AddFilter
    ''' fails.
    ''' </summary>
    Protected _isGraphBuilt As Boolean = False

    ''' <summary>
    ''' object to detect whether pause event was thrown from base recorder internally
    ''' </summary>
    Private _isRenderingPaused As Boolean = False 'used for detecting whether rendering is paused or not

    ''' <summary>
    ''' Sample callbacks for the first and second audio devices. They are declared WithEvents so
    ''' this class can re-raise their AudioSampleReceived. Only these two exist, so a third device
    ''' gets a grabber but no callback.
    ''' </summary>
    Protected WithEvents captureSampleCB As CaptureSample
    Protected WithEvents captureSampleCB1 As CaptureSample

    ''' <summary>
    ''' RenderFile compares this to choose which application name string goes to the media detector.
    ''' It is private and set only here.
    ''' </summary>
    Private _captureApplicationName As String = "MeldanixVideoRecorder"
    ''' <summary>
    ''' Managed copies of the text overlay structures, read by the TextOverlays setter.
    ''' ConfigureVideoSettings walks this array and sends only the checked entries.
    ''' </summary>
    Private _struTextOverlay() As tagTextOverlay
    ''' <summary>
    ''' InitializeTextOverlay writes the measured pixel size of each overlay's text into these two
    ''' fields. GetCalculatedBottomRightCoordinates reads them straight after, for that same
    ''' overlay.
    ''' </summary>
    Private textOverlayHeight As Integer
    Private textOverlayWidth As Integer
    ''' <summary>
    ''' Managed copy of the structure behind DateTimeOverlayPtr, with its font face pointer replaced
    ''' by a fresh CoTaskMem string.
    ''' </summary>
    Private _struDateTimeOverlay As tagTextOverlay

#End Region

#End Region


#Region "constants"
    ''' <summary>
    ''' SetNotifyWindow in RenderFile makes the graph post this message id to the playback window.
    ''' &amp;H8001 is WM_APP plus one, in the range Windows leaves for application use.
    ''' </summary>
    Protected Const WM_GRAPHNOTIFY As Integer = &H8001
    ''' <summary>
    ''' E_FAIL as a signed Integer. It is negative, so every hr &lt; 0 check treats it as a failure.
    ''' </summary>
    Protected Const E_FAIL As Integer = &H80004005
    Protected Const REGDB_E_CLASSNOTREG As Integer = &H80040154


#End Region

#Region "Properties"

    Public WriteOnly Property ASFProfileFromCustomFiles As String
        Set(value As String)
            _prxFilePath = value
        End Set
    End Property
    ''' <summary>
    ''' used to set the asf profile path for 2nd audio dev
    ''' </summary>
    Public WriteOnly Property ASFProfileFor2ndAudioDevice As String
        Set(value As String)
            _prxPath2ndAudioDevice = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the caller's list reference as it is. CleanUpGraph later clears the list this field
    ''' points to, so the caller's own list object is emptied too.
    ''' </summary>
    Public WriteOnly Property AudioDevice As List(Of String)
        Set(ByVal value As List(Of String))
            _audioCaptureDevices = value
        End Set
    End Property

    ''' <summary>
    ''' ConstructCaptureGraph adds audio sources only when this is True.
    ''' </summary>
    Public WriteOnly Property AudioRecording As Boolean
        Set(value As Boolean)
            _enableAudioCapturing = value
        End Set
    End Property

    Public WriteOnly Property BoostPerformance As Boolean
        Set(value As Boolean)
            _boostPerformance = value
        End Set
    End Property

    Public WriteOnly Property AudioFormat As AudioFormats
        Set(ByVal value As AudioFormats)
            _selectedOutputAudioFormat = value
        End Set
    End Property


    Public WriteOnly Property VideoFormat As VideoFormats
        Set(ByVal value As VideoFormats)
            _selectedOutputVideoFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Protected, so only derived recorders can turn the screen source off.
    ''' </summary>
    Protected WriteOnly Property VideoRecording As Boolean
        Set(ByVal value As Boolean)
            _enableVideoCapturing = value
        End Set
    End Property


    ''' <summary>
    ''' sets the output file name to be recorded
    ''' </summary>
    Public WriteOnly Property SetOutputFileName As String
        Set(ByVal value As String)
            _outputFileName = value
        End Set
    End Property

    ''' <summary>
    ''' gets the uri of the last recorded file
    ''' </summary>
    Public ReadOnly Property LastRecordedFile As List(Of String)
        Get
            Return _outputFileList
        End Get
    End Property

    ''' <summary>
    ''' sets the location to save the output file
    ''' </summary>
    Public WriteOnly Property SetStoragePath As String
        Set(ByVal value As String)
            _storagePath = value
        End Set
    End Property

    ''' <summary>
    ''' Zero, the default, means no frame rate is sent to the filter.
    ''' </summary>
    Public WriteOnly Property SetFramerate As Integer
        Set(ByVal value As Integer)
            _videoCapturingFramerate = value
        End Set
    End Property

    Public WriteOnly Property CaptureLayeredWindow As Boolean
        Set(ByVal value As Boolean)
            _captureLayeredWindow = value
        End Set
    End Property

    Public WriteOnly Property CaptureMouse As Boolean
        Set(value As Boolean)
            _captureMouse = value
        End Set
    End Property

    ''' <summary>
    ''' returns array of  the DsDevices instance representing list of audio caotuere devices
    ''' </summary>
    Public ReadOnly Property GetAudioDevices() As DsDevice()
        Get
            ' Enumerates the audio input category anew on every read, so the array reflects the
            ' devices present at that moment.
            Return DsDevice.GetDevicesOfCat(FilterCategory.AudioInputDevice)
        End Get
    End Property


    Public WriteOnly Property SetTagText As String
        Set(value As String)
            _tagText = value
        End Set
    End Property


    Public WriteOnly Property IsTrailVersion As Boolean
        Set(value As Boolean)
            _isTrailVersion = value
        End Set
    End Property

    Public WriteOnly Property SetWAVFileProperties As IPropertySetter
        Set(ByVal value As IPropertySetter)
            _propertySetter = value
        End Set
    End Property

    Public WriteOnly Property SetMP3FileProperties As IPropertySetter
        Set(ByVal value As IPropertySetter)
            _mp3PropertySetter = value
        End Set
    End Property

    Public WriteOnly Property GetAudioPeak As Boolean
        Set(ByVal value As Boolean)
            _detectAudioPeak = value
        End Set
    End Property

    ''' <summary>
    ''' returns list of files recorded
    ''' </summary>
    Public ReadOnly Property GetRecordedFileList As List(Of String)
        Get
            Return _outputFileList
        End Get
    End Property

    Public WriteOnly Property ShowRectangle As Boolean
        Set(ByVal value As Boolean)
            _displayBackRec = False 'setting to false for public api
        End Set
    End Property

    ''' <summary>
    ''' ConfigureVideoSettings reads this and sends 1 or 0 to the filter. Changing it after the
    ''' graph is built reaches the filter only through ChangeRecordingEffectsSettings.
    ''' </summary>
    Public Property EnableMouseHighlight As Boolean
        Set(value As Boolean)
            _enableMouseHighlight = value
        End Set
        Get
            Return _enableMouseHighlight
        End Get
    End Property

    ''' <summary>
    ''' ConfigureMouseHighlight sends only sizes from 16 to 255. InitializeVideoSettings sends the
    ''' raw value earlier.
    ''' </summary>
    Public Property MouseHighlightSize As Integer
        Set(value As Integer)
            _mouseHighlightSize = value
        End Set
        Get
            Return _mouseHighlightSize
        End Get
    End Property


    ''' <summary>
    ''' The getter converts with CByte, so reading it while _mouseOpacity still holds its -1 default
    ''' throws OverflowException. ConfigureMouseHighlight checks the field's range before it reads
    ''' this property.
    ''' </summary>
    Public Property MouseOpacity() As Byte
        Set(value As Byte)
            _mouseOpacity = value
        End Set
        Get
            Return CByte(_mouseOpacity)
        End Get
    End Property

    ''' <summary>
    ''' ConfigureVideoSettings passes a non-zero handle to put_CustomCursor when the graph is built;
    ''' a zero handle skips the call.
    ''' </summary>
    Public Property SetMouseCursor() As IntPtr

        Set(value As IntPtr)
            _cursorHandle = value
        End Set
        Get
            Return _cursorHandle
        End Get

    End Property


    Public Property SetMouseHighlightShape As MOUSEEFFECTSHAPE
        Set(value As MOUSEEFFECTSHAPE)
            _mouseHighlightShape = value
        End Set
        Get
            Return _mouseHighlightShape
        End Get

    End Property


    ''' <summary>
    ''' when set store the value to the list of volume levels for audio devices
    ''' when get returns the list of volume levels for audio devices
    ''' </summary>
    Public Property SetVolumeLevelForAudioDevices As List(Of Integer)
        Set(value As List(Of Integer))
            ' Volume percentages, one per device, in the same order as AudioDevice.
            ' ConfigureCaptureAudioDevice applies them only when the two lists have the same
            ' length.
            _listOfVolumeLevels = value
        End Set
        Get
            Return _listOfVolumeLevels
        End Get
    End Property

    Public Property EnableMouseRightClick As Boolean
        Set(value As Boolean)
            _enableMouseRightClick = value
        End Set
        Get
            Return _enableMouseRightClick
        End Get
    End Property


    ''' <summary>
    ''' Values outside 16 to 200 are ignored without an error and the previous size is kept;
    ''' MouseLeftClickSize follows the same rule. For example, setting 10 leaves the size at 16.
    ''' </summary>
    Public Property MouseRightClickSize As Integer
        Set(value As Integer)
            If value >= 16 AndAlso value <= 200 Then
                _mouseRightClickSize = value
            End If
        End Set
        Get
            Return _mouseRightClickSize
        End Get
    End Property

    Public Property MouseRightClickBorderSize As Integer
        Set(value As Integer)
            _mouseRightClickBorderSize = value
        End Set
        Get
            Return _mouseRightClickBorderSize
        End Get
    End Property

    Public Property MouseRightClickShape() As MOUSEEFFECTSHAPE
        Set(value As MOUSEEFFECTSHAPE)
            _mouseRightClickShape = value
        End Set
        Get
            Return _mouseRightClickShape
        End Get

    End Property

    Public Property EnableMouseLeftClick As Boolean
        Set(value As Boolean)
            _enableMouseLeftClick = value
        End Set
        Get
            Return _enableMouseLeftClick
        End Get
    End Property

    Public Property MouseLeftClickSize As Integer
        Set(value As Integer)
            If value >= 16 AndAlso value <= 200 Then
                _mouseLeftClickSize = value
            End If
        End Set
        Get
            Return _mouseLeftClickSize
        End Get
    End Property

    Public Property MouseLeftClickShape() As MOUSEEFFECTSHAPE
        Set(value As MOUSEEFFECTSHAPE)
            _mouseLeftClickShape = value
        End Set
        Get
            Return _mouseLeftClickShape
        End Get
    End Property

    ''' <summary>
    ''' ConfigureCaptureMouseLeftClick sends this width only when it is above 0. The field has no
    ''' initial value, so it stays unsent until set.
    ''' </summary>
    Public Property MouseLeftClickBorderWidth As Integer
        Set(value As Integer)
            _mouseLeftClickBorderWidth = value
        End Set
        Get
            Return _mouseLeftClickBorderWidth
        End Get
    End Property


    Public Property MouseLeftButtonDownHighlightSize As Integer
        Set(value As Integer)
            _mouseLeftButtonDownHighlightSize = value
        End Set
        Get
            Return _mouseLeftButtonDownHighlightSize
        End Get

    End Property
    Public Property MouseRightButtonDownHighlightSize As Integer
        Set(value As Integer)
            _mouseRightButtonDownHighlightSize = value
        End Set
        Get
            Return _mouseRightButtonDownHighlightSize
        End Get
    End Property

    Public Property MouseRightClickBorderWidth As Integer
        Set(value As Integer)
            _mouseRightClickBorderWidth = value
        End Set
        Get
            Return _mouseRightClickBorderWidth
        End Get
    End Property
    ''' <summary>
    ''' Get or sets the time to be displayed in theoutput
    ''' </summary>
    Public Property EnableDateTimeOverlay As Boolean
        Set(value As Boolean)
            _enableDateTimeOverlay = value
        End Set
        Get
            Return _enableDateTimeOverlay
        End Get

    End Property

    ''' <summary>
    ''' The setter converts with CByte, so values outside 0 to 255 throw. The getter widens the
    ''' stored byte back to Integer.
    ''' </summary>
    Public Property BoostScreenRecordingPerformance() As Integer
        Set(value As Integer)
            _BoostScreenRecordingPerformance = CByte(value)
        End Set
        Get
            Return _BoostScreenRecordingPerformance
        End Get
    End Property

    ''' <summary>
    ''' Unmanaged pointers supplied by the caller, kept so the getter can return them. The managed
    ''' copies live in _struTextOverlay.
    ''' </summary>
    Private _textOverlays() As IntPtr

    Public Property TextOverlays() As IntPtr()

        Get


            Return _textOverlays
        End Get
        Set(ByVal value() As IntPtr)

            ' The array is resized before the Try, so a Nothing value throws here instead of being
            ' logged.
            _textOverlays = value
            ' ReDim to Length - 1 gives one slot per pointer; an empty array gives an empty
            ' overlay list.
            ReDim _struTextOverlay(value.Length - 1)
            Try
                Dim struTextOverlayTemp As tagTextOverlay
                For iCount As Integer = 0 To value.Length - 1
                    struTextOverlayTemp = New tagTextOverlay
                    ' Copies each native structure into managed memory now, so later changes
                    ' behind the pointer do not reach the copy. A bad pointer stops the loop, and
                    ' the remaining slots keep their defaults.
                    struTextOverlayTemp = CType(PtrToStructure(value(iCount), GetType(tagTextOverlay)), tagTextOverlay)
                    _struTextOverlay(iCount) = struTextOverlayTemp
                Next
            Catch ex As Exception
                RaiseEvent OnWriteLog("Exception in the TextOverlays property" & ex.ToString)
            End Try
        End Set
    End Property

    Private _dateTimeOverlay As IntPtr


    Public Property DateTimeOverlayPtr() As IntPtr
        Get
            Return _dateTimeOverlay
        End Get
        Set(ByVal value As IntPtr)
            _dateTimeOverlay = value
            Try
                _struDateTimeOverlay = New tagTextOverlay
                ' Copies the structure, then replaces lfFaceName with a new CoTaskMem string built
                ' from FontName. ConfigureVideoSettings passes that pointer as the last argument
                ' to put_DateTimeOverlay.
                _struDateTimeOverlay = CType(PtrToStructure(value, GetType(tagTextOverlay)), tagTextOverlay)
                _struDateTimeOverlay.objLogFont.lfFaceName = StringToCoTaskMemAuto(_struDateTimeOverlay.FontName)
            Catch ex As Exception
                RaiseEvent OnWriteLog("Exception while setting date time overlays " & ex.ToString)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Integer on/off flags passed to the filter as they are. ConfigureVideoSettings does the extra
    ''' per-overlay work only when the value is exactly 1.
    ''' </summary>
    Public Property IsToShowTextOverlays As Integer

    Public Property IsToShowElapseTime As Integer
    Public Property IsToShowDateTimeOverlay As Integer
    Public Property DateTimeFormatNumber As Integer

    ''' <summary>
    ''' 1 turns on time lapse and makes ConfigureVideoSettings also send dbTimeLapseFrameRate; any
    ''' other value sends only the enable flag.
    ''' </summary>
    Public Property IsTimeLapse As Byte


    Public Property TimeLapseTime As Integer
    Public Property TimeLapseValue As Integer
    Public Property dbTimeLapseFrameRate As Double

    Public Property SetElapsedTimeString As String
        Set(value As String)
            _elapsedTimeString = value
        End Set
        Get
            Return _elapsedTimeString
        End Get
    End Property

    Public Property SetApplicationLocale As String
        Set(value As String)
            _applicationLocaleLanguage = value
        End Set
        Get
            Return _applicationLocaleLanguage
        End Get
    End Property

    ''' <summary>
    ''' Selects which format string GetDateTimeFormatString produces for the date/time overlay.
    ''' </summary>
    Public Property SetDateTimeFormat As DateTimeFormat
        Get
            Return _selectedDateTimeFormat
        End Get
        Set(ByVal value As DateTimeFormat)

            _selectedDateTimeFormat = value
        End Set
    End Property

    Public Property IsMotionDetectionEnabled() As Boolean = False

    ''' <summary>
    ''' Non-zero enables image overlays. ConfigureImageOverlays then reads OverlayImages, which must
    ''' not be Nothing, and may also pass this byte to put_UseGraphicsFactory.
    ''' </summary>
    Public Property EnableImageOverlay() As Byte

    ''' <summary>
    ''' ConfigureImageOverlays sets this to the union of all image boxes computed by
    ''' GetTotalRectangleArea.
    ''' </summary>
    Public Property TotalOverlayRectangleArea() As Rect
    Public Property OverlayImages() As List(Of ImageInfo)

#End Region

    ''' <summary>
    ''' Returns the index of the first device whose name equals nameVal or appears inside it.
    ''' Returns E_FAIL, a negative value, when nothing matches or an input is missing. Because
    ''' containment counts, a stored name such as Microphone 2 matches a device named Microphone if
    ''' that device comes first in the array.
    ''' </summary>
    Private Function SearchDevice(ByVal nameVal As String, ByVal devices As DsDevice()) As Integer

        If String.IsNullOrEmpty(nameVal) OrElse devices Is Nothing Then Return E_FAIL

        For i As Integer = 0 To devices.Length - 1
            If (nameVal.Contains(devices(i).Name) OrElse nameVal.Equals(devices(i).Name)) Then Return i
        Next

        Return E_FAIL
    End Function

    ''' <summary>
    ''' returns the output file name
    ''' </summary>
    Protected Function GetOutputFilename() As String
        ' In VB, comparing a string to Nothing with = treats an empty string as Nothing. So both
        ' an unset and an empty storage path fall back to the temp folder.
        Dim storagePathString As String = String.Empty

        If _storagePath = Nothing Then
            storagePathString = _defaultStoragePath
        ElseIf _storagePath <> Nothing Then
            storagePathString = _storagePath
        End If

        ' Writes the default name back into _outputFileName, so this getter changes state: after
        ' the first call the default stays even if _defaultFileName changes later.
        If _outputFileName = Nothing Then
            _outputFileName = _defaultFileName
        End If

        ' Example: with no storage path and a default name of rec.wmv, the result is the temp
        ' folder joined with rec.wmv.
        Return Path.Combine(storagePathString, _outputFileName)
    End Function

    ''' <summary>
    ''' returns the date time format string to be used by the date time overlay
    ''' </summary>
    ''' <returns></returns>
    Private Function GetDateTimeFormatString() As IntPtr
        ' Returns a new CoTaskMem pointer holding a format string chosen by
        ' _selectedDateTimeFormat. Any value not listed falls back to the same string as DATE.
        Dim formatString As String = String.Empty

        Select Case (_selectedDateTimeFormat)
            Case DateTimeFormat.DATE
                formatString = "dd'/''MM'/''yyyy"
            Case DateTimeFormat.DATE_AND_TIME
                formatString = "dd'/''MM'/''yyyy h:mm:ss t"

            Case DateTimeFormat.LONG_DATE
                formatString = "MM'/''dd'/''yyyy"

            Case DateTimeFormat.LONG_DATE_AND_TIME
                formatString = "MM'/''dd'/''yyyy h:mm:ss t"

            Case Else
                formatString = "dd'/''MM'/''yyyy"

        End Select

        Return StringToCoTaskMemAuto(formatString)
    End Function

    ''' <summary>
    ''' returns True if running on Windows Vista or later
    ''' </summary>
    Private Function IsWindowsVista() As Boolean
        Dim retVal As Boolean = False
        ' Major version 6 and above covers Vista and every later Windows release.
        If Environment.OSVersion.Version.Major >= 6 Then
            retVal = True
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Adds one capture filter to the graph for each name in _audioCaptureDevices and sets each
    ''' filter's mix level. A name that is not found, or any AddFilter failure, stops the loop and
    ''' returns a failure, and filters added before that stay in the graph. Returns 0 when every
    ''' device was added.
    ''' </summary>
    Private Function ConfigureCaptureAudioDevice() As Integer
        ' Version 5.0 is Windows 2000, which takes its own path that can also add sample grabbers.
        If Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor = 0 Then
            IsRunningOn2000 = True
            Return ConfigureCaptureAudioDeviceWin2000()
        End If

        Dim devices() As DsDevice = Nothing
        Dim deviceIndex As Integer = 0
        Dim deviceType As Guid = New Guid
        Dim moduleInstance As Object = Nothing
        Dim captureDevice As IMoniker = Nothing
        Dim myMixer As IAMAudioInputMixer = Nothing

        Try
            devices = DirectShowLib.DsDevice.GetDevicesOfCat(FilterCategory.AudioInputDevice)


            ' The IID of IBaseFilter, requested from each moniker so BindToObject returns the
            ' filter itself.
            deviceType = GetType(IBaseFilter).GUID

            For i As Integer = 0 To _audioCaptureDevices.Count - 1

                deviceIndex = SearchDevice(_audioCaptureDevices(i), devices)

                If deviceIndex < 0 Then
                    _isGraphBuilt = False
                    Return E_FAIL
                Else
                    Try

                        captureDevice = devices(deviceIndex).Mon
                        ' Creates the filter instance for the moniker. The result replaces
                        ' _audioCaptureFilter, so after the loop that field holds only the last
                        ' device.
                        captureDevice.BindToObject(Nothing, Nothing, deviceType, moduleInstance)
                        _audioCaptureFilter = CType(moduleInstance, IBaseFilter)
                    Catch ex As Exception
                        RaiseEvent OnWriteLog("Exception while searching devices" & ex.ToString)
                        Return E_FAIL
                    End Try

                    ' The filter's name in the graph is the device string as the caller gave it.
                    hr = _graphBuilder.AddFilter(_audioCaptureFilter, _audioCaptureDevices(i))

                    If hr < 0 Then
                        RaiseEvent OnWriteLog("Failed to add filter to altered graph ")

                        Return hr
                    Else

                        Try

                            myMixer = DirectCast(_audioCaptureFilter, IAMAudioInputMixer)
                            ' Volumes apply only when the list has exactly one entry per device;
                            ' otherwise every device keeps its current level.
                            If _listOfVolumeLevels IsNot Nothing AndAlso _listOfVolumeLevels.Count > 0 AndAlso _listOfVolumeLevels.Count = _audioCaptureDevices.Count Then
                                ' Values are percentages, so 75 becomes 0.75 for put_MixLevel. A
                                ' filter without IAMAudioInputMixer throws InvalidCastException
                                ' here, which is logged, and the device stays in the graph.
                                hr = myMixer.put_MixLevel(_listOfVolumeLevels(i) / 100)
                            End If
                        Catch ex As Exception
                            RaiseEvent OnWriteLog("Exception while searching devices" & ex.ToString)
                        End Try

                        'just release the COM object
                        If myMixer IsNot Nothing Then
                            hr = Marshal.ReleaseComObject(myMixer)
                            myMixer = Nothing
                        End If

                    End If
                End If
            Next

            _isGraphBuilt = True

            If devices IsNot Nothing Then
                Array.Clear(devices, 0, devices.Length - 1)
                Array.Resize(Of DsDevice)(devices, 0)
                devices = Nothing

                deviceType = Nothing
            End If
            Return 0
        Catch ex As Exception
            RaiseEvent OnWriteLog("Exception while searching devices" & ex.ToString)
            Return E_FAIL

        End Try
    End Function 'ConfigureCaptureAudioDevice

    ''' <summary>
    ''' Runs the same device loop as ConfigureCaptureAudioDevice. With _detectAudioPeak on, it also
    ''' adds a sample grabber per device, set to the format of the device's first output pin, and
    ''' attaches callbacks for the first two devices. Returns 0 when every device was added.
    ''' </summary>
    Private Function ConfigureCaptureAudioDeviceWin2000() As Integer

        Dim devices() As DsDevice = Nothing
        Dim deviceIndex As Integer = 0
        Dim myMixer As IAMAudioInputMixer = Nothing
        Dim iPinEnum As IEnumPins = Nothing
        Dim deviceType As Guid = New Guid
        Dim moduleInstance As Object = Nothing
        Dim captureDevice As IMoniker = Nothing
        Dim iPins(1) As IPin
        Dim outPutPinInfo As PinInfo = New PinInfo
        Dim audioMediaType As AMMediaType = New AMMediaType
        Dim iPin As IPin = Nothing
        Dim myIStreamConfig As IAMStreamConfig = Nothing
        Dim myISampleGrabber As ISampleGrabber = Nothing

        ' Only the moniker binding and the mixer steps catch exceptions here, so any other COM
        ' exception passes up through ConstructCaptureGraph.
        devices = DirectShowLib.DsDevice.GetDevicesOfCat(FilterCategory.AudioInputDevice)
        ' A fresh list on each call. Grabber i is added in iteration i, which keeps
        ' _sampleGrabberObj(i) lined up with device i.
        _sampleGrabberObj = New List(Of ISampleGrabber)

        deviceType = GetType(IBaseFilter).GUID

        For i As Integer = 0 To _audioCaptureDevices.Count - 1

            deviceIndex = SearchDevice(_audioCaptureDevices(i), devices)

            If deviceIndex = -1 Then
                _isGraphBuilt = False
                Return -1
            Else
                Try

                    captureDevice = devices(deviceIndex).Mon
                    captureDevice.BindToObject(Nothing, Nothing, deviceType, moduleInstance)
                    _audioCaptureFilter = CType(moduleInstance, IBaseFilter)
                Catch ex As Exception
                    RaiseEvent OnWriteLog("Exception while searching devices" & ex.ToString)
                    Return -1
                End Try

                hr = _graphBuilder.AddFilter(_audioCaptureFilter, _audioCaptureDevices(i))

                If hr < 0 Then
                    RaiseEvent OnWriteLog("Failed to add filter to altered graph " & hr.ToString)

                    Return hr
                Else

                    Try

                        myMixer = DirectCast(_audioCaptureFilter, IAMAudioInputMixer)
                        If _listOfVolumeLevels IsNot Nothing AndAlso _listOfVolumeLevels.Count > 0 AndAlso _listOfVolumeLevels.Count = _audioCaptureDevices.Count Then
                            hr = myMixer.put_MixLevel(_listOfVolumeLevels(i) / 100)
                        End If
                    Catch ex As Exception
                        RaiseEvent OnWriteLog("Exception while searching devices" & ex.ToString)
                    End Try

                    If _detectAudioPeak Then
                        hr = _audioCaptureFilter.EnumPins(iPinEnum)
                        If hr < 0 Then
                            Return hr
                        End If
                        ' Walks the pins one at a time until it finds an output pin. That pin's
                        ' IAMStreamConfig supplies the format the grabber will accept.
                        Do
                            iPinEnum.Next(1, iPins, 0)
                            hr = iPins(0).QueryPinInfo(outPutPinInfo)
                            If hr < 0 Then
                                Return hr
                            End If

                            If outPutPinInfo.dir = PinDirection.Output Then

                                iPin = iPins(0)
                                Exit Do
                            End If
                        Loop

                        myIStreamConfig = DirectCast(iPin, IAMStreamConfig)

                        hr = myIStreamConfig.GetFormat(audioMediaType)

                        If hr < 0 Then
                            Return hr

                        End If


                        ' Creates a new grabber for each device. SetOneShot(False) below keeps it
                        ' delivering samples continuously instead of stopping after the first one.
                        myISampleGrabber = DirectCast(New SampleGrabber, ISampleGrabber)
                        _sampleGrabberObj.Add(myISampleGrabber)

                        hr = _graphBuilder.AddFilter(DirectCast(_sampleGrabberObj(i), IBaseFilter), "SampleGrabberEx")

                        If hr < 0 Then
                            Return hr
                        End If

                        hr = _sampleGrabberObj(i).SetOneShot(False)

                        If hr < 0 Then
                            Return hr
                        End If
                        ' Callbacks are numbered 1 and 2 for devices 0 and 1. With a second
                        ' argument of 1, SampleGrabber calls the callback's BufferCB with a copy
                        ' of each buffer.
                        If i = 0 Then
                            captureSampleCB = New CaptureSample(i + 1)
                            hr = _sampleGrabberObj(i).SetCallback(captureSampleCB, 1)
                            If hr < 0 Then
                                Return hr
                            End If
                        ElseIf i = 1 Then
                            captureSampleCB1 = New CaptureSample(i + 1)
                            hr = _sampleGrabberObj(i).SetCallback(captureSampleCB1, 1)

                            If hr < 0 Then
                                Return hr
                            End If
                        End If


                        ' Buffering is off because samples go to the callback instead of being
                        ' kept for GetCurrentBuffer.
                        hr = _sampleGrabberObj(i).SetBufferSamples(False)
                        If hr < 0 Then
                            Return hr
                        End If

                        ' Restricts the grabber to the device's own format, then frees the media
                        ' type block that GetFormat returned.
                        hr = _sampleGrabberObj(i).SetMediaType(audioMediaType)
                        If hr < 0 Then
                            Return hr
                        End If

                        If audioMediaType IsNot Nothing Then
                            DsUtils.FreeAMMediaType(audioMediaType)

                        End If

                        ' The pin and the enumerator are released on every pass, since both are
                        ' fetched again for the next device.
                        If iPin IsNot Nothing Then
                            hr = Marshal.ReleaseComObject(iPin)
                            iPin = Nothing
                        End If

                        If iPinEnum IsNot Nothing Then
                            hr = Marshal.ReleaseComObject(iPinEnum)
                            iPinEnum = Nothing
                        End If
                    End If

                End If
            End If
        Next

        _isGraphBuilt = True

        Array.Clear(devices, 0, devices.Length - 1)
        Array.Resize(Of DsDevice)(devices, 0)
        devices = Nothing

        deviceType = Nothing


        Return 0

    End Function


    ''' <summary>
    ''' Sends the mouse highlight colour, size, opacity and shape. Size goes out only within 16 to
    ''' 255 and opacity only within 1 to 255, so the defaults of 0 and -1 leave the values
    ''' InitializeVideoSettings sent in place. Exceptions are logged and the method still returns 0.
    ''' </summary>
    Private Function ConfigureMouseHighlight() As Integer
        Try


            ' The colour goes out without a range check here. SetMouseHightLightColor stores only
            ' triples within 0 to 255, and the fields start at 0.
            hr = _videoSettings.put_MouseHighlightColor(_MouseHightLightRed, _MouseHightLightGreen, _MouseHightLightBlue)
            If hr < 0 Then
                Return hr
            End If


            If _mouseHighlightSize > 15 AndAlso _mouseHighlightSize < 256 Then
                hr = _videoSettings.put_MouseHighlightSize(_mouseHighlightSize)
                If hr < 0 Then

                    Return hr
                End If
            End If


            ' The field is range-checked before the MouseOpacity getter is read, so that getter's
            ' CByte never sees the -1 default.
            If _mouseOpacity > 0 AndAlso _mouseOpacity < 256 Then
                hr = _videoSettings.put_MouseHighlightOpacity(MouseOpacity)
                If hr < 0 Then
                    Return hr
                End If
            End If

            ' The shape is always sent, whatever happened to size and opacity.
            hr = _videoSettings.put_MouseHighlightShape(CInt(SetMouseHighlightShape))
            If hr < 0 Then
                Return hr
            End If

        Catch ex As Exception
            RaiseEvent OnWriteLog("Exception while configuring audio video muxer " & ex.ToString)

        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Sends the right-click marker's size, border width, shape and colours, plus the button-down
    ''' highlight shape. The first failing call is logged and its HRESULT returned; exceptions are
    ''' logged and 0 is returned.
    ''' </summary>
    Private Function ConfigureCaptureMouseRightClick() As Integer

        Try
            ' Always true through the property, whose setter keeps values between 16 and 200.
            If MouseRightClickSize > 0 Then


                hr = _videoSettings.put_MouseRightClickSize(MouseRightClickSize)

                If hr < 0 Then
                    RaiseEvent OnWriteLog("Exception while setting mouse crisor size" & hr.ToString)
                    Return hr
                End If
            End If

            ' The border width goes out only when positive; its default of 1 means it is normally
            ' sent.
            If MouseRightClickBorderWidth > 0 Then
                hr = _videoSettings.put_MouseRightClickBorderWidth(_mouseRightClickBorderWidth)
                If hr < 0 Then
                    RaiseEvent OnWriteLog("Exception while setting mouse right click border size" & hr.ToString)
                    Return hr
                End If
            End If

            ' The shape is always sent, even when size and border width were skipped.
            hr = _videoSettings.put_MouseRightClickShape(CInt(MouseRightClickShape))

            If hr < 0 Then
                RaiseEvent OnWriteLog("Exception while setting mouse right click shape" & hr.ToString)
                Return hr
            End If

            hr = _videoSettings.put_MouseRightButtonDownHighlightColor(_mouseRightButtonDownHighlightColorRed, _mouseRightButtonDownHighlightColorGreen, _mouseRightButtonDownHighlightColorBlue)


            If hr < 0 Then
                RaiseEvent OnWriteLog("Exception while highlight color of right click mouse" & hr.ToString)
                Return hr
            End If
            hr = _videoSettings.put_MouseRightClickColor(_MouseRightClickRed, _MouseRightClickGreen, _MouseRightClickBlue)

            If hr < 0 Then
                RaiseEvent OnWriteLog("Exception while setting mouse right click box  button down highlight color" & hr.ToString)
                Return hr
            End If

            ' The button-down highlight reuses the right-click shape instead of having a shape of
            ' its own.
            hr = _videoSettings.put_MouseRightButtonDownHighlightShape(CInt(MouseRightClickShape))
            If hr < 0 Then

                RaiseEvent OnWriteLog("Exception while setting mouse right click box down highlight color" & hr.ToString)
                Return hr

            End If
        Catch ex As Exception
            RaiseEvent OnWriteLog("Exception while configuring capture mouse rightclick" & ex.ToString)

        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Left-click counterpart of ConfigureCaptureMouseRightClick, with the same order of calls and
    ''' the same error handling.
    ''' </summary>
    Private Function ConfigureCaptureMouseLeftClick() As Integer
        Try
            If MouseLeftClickSize > 0 Then

                hr = _videoSettings.put_MouseLeftClickSize(MouseLeftClickSize)

                If hr < 0 Then
                    RaiseEvent OnWriteLog("Exception while setting mouse right click size" & hr.ToString)
                    Return hr
                End If
            End If
            ' The border width is sent only when positive. Its field has no default, so it stays 0
            ' and unsent until MouseLeftClickBorderWidth is set.
            If MouseLeftClickBorderWidth > 0 Then

                hr = _videoSettings.put_MouseLeftClickBorderWidth(_mouseLeftClickBorderWidth)


                If hr < 0 Then
                    RaiseEvent OnWriteLog("Exception while setting Mouse left click border width" & hr.ToString)
                    Return hr
                End If
            End If

            hr = _videoSettings.put_MouseLeftClickShape(CInt(MouseLeftClickShape))
            If hr < 0 Then
                RaiseEvent OnWriteLog("Exception while setting mouse left click shape" & hr.ToString)
                Return hr
            End If

            If MouseLeftButtonDownHighlightSize > 0 Then

            End If

            hr = _videoSettings.put_MouseLeftButtonDownHighlightColor(_mouseLeftButtonDownHighlightColorRed, _mouseLeftButtonDownHighlightColorGreen, _mouseLeftButtonDownHighlightColorBlue)


            If hr < 0 Then
                RaiseEvent OnWriteLog("Exception while setting mouse left shape button down highlight color" & hr.ToString)
                Return hr

            End If

            hr = _videoSettings.put_MouseLeftClickColor(_MouseLeftClickRed, _MouseLeftClickGreen, _MouseLeftClickBlue)

            If hr < 0 Then
                RaiseEvent OnWriteLog("Exception while setting mouse left click color" & hr.ToString)
                Return hr
            End If

            ' The button-down highlight reuses the left-click shape.
            hr = _videoSettings.put_MouseLeftButtonDownHighlightShape(CInt(MouseLeftClickShape))
            If hr < 0 Then
                RaiseEvent OnWriteLog("Exception while setting mouse left click highlight shape" & hr.ToString)
                Return hr
            End If

        Catch ex As Exception
            RaiseEvent OnWriteLog("Exception while configuring mouse clicks" & ex.ToString)

        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Pushes every stored setting to the capture filter through _videoSettings in a fixed order.
    ''' Defaults come first, then the licence tag, pausing, frame rate, layered windows, cursor and
    ''' mouse effects. After those come the region, date/time and text overlays, time lapse, boost,
    ''' elapsed-time text and locale. Most failures are logged and returned at once, leaving later
    ''' settings unsent, and any exception returns E_FAIL.
    ''' </summary>
    Private Function ConfigureVideoSettings(ByVal iFilter As IBaseFilter) As Integer
        Dim emptyRectangle As Rectangle
        Dim byteIsCaptureLayeredWindow As Byte = 0

        Try

            ' Runs first so every mouse effect starts disabled with the current sizes, shapes and
            ' colours. The enable flags are then set below from the properties.
            InitializeVideoSettings(_videoSettings)

            If _isTrailVersion = False Then 'False = licencefile is farud

                hr = _videoSettings.put_TrailVersion(False)

                If hr < 0 Then
                    RaiseEvent OnWriteLog("FAILED  trail version" & hr.ToString)

                    Return hr
                End If

            ElseIf _isTrailVersion AndAlso _tagText IsNot String.Empty Then 'valid trial version

                ' Copies the tag text into a new CoTaskMem string for the filter.
                Dim strTagText As IntPtr = StringToCoTaskMemAuto(_tagText)

                hr = _videoSettings.put_TagText(strTagText)

                If hr < 0 Then
                    RaiseEvent OnWriteLog("Failed  to put tag valueo media sink " & hr.ToString)
                    Return hr
                End If
            End If
            ' When video is captured without audio, force pausing is turned on in the filter.
            If _enableVideoCapturing AndAlso Not _enableAudioCapturing Then

                hr = _videoSettings.put_ForcePausing(True)
                If hr < 0 Then
                    RaiseEvent OnWriteLog("Unable to set force pausing for sink filter" & hr.ToString)
                    Return hr
                End If
            End If

            If _videoCapturingFramerate > 0 Then
                hr = _videoSettings.put_FrameRate(_videoCapturingFramerate)
                If hr < 0 Then
                    RaiseEvent OnWriteLog("Failed to set frame rate" & hr.ToString)
                    Return hr
                End If
            End If

            ' With DWM composition on Vista or later, 0 is sent even if layered capture was
            ' requested.
            If Not _captureLayeredWindow OrElse (IsWindowsVista() AndAlso GdiNative.Gdi.IsDwmCompositionEnabled()) Then
                byteIsCaptureLayeredWindow = 0
            Else
                byteIsCaptureLayeredWindow = 1 ' true
            End If
            ' The layered-window byte is always sent, either 0 or 1.
            hr = _videoSettings.put_CaptureLayeredWindows(byteIsCaptureLayeredWindow)

            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed while setting capture layered windows value " & hr.ToString)
                Return hr
            End If


            If _boostPerformance Then
                hr = _videoSettings.put_BoostPerformance(1)

                If hr < 0 Then

                    RaiseEvent OnWriteLog("Failed at put.boost performance" & hr.ToString)

                    Return hr

                End If
            End If

            ' A zero handle means no custom cursor was given, so the call is skipped.
            If _cursorHandle <> IntPtr.Zero Then

                hr = _videoSettings.put_CustomCursor(_cursorHandle)
                If hr < 0 Then
                    RaiseEvent OnWriteLog("Failed to set custom cursor " & hr.ToString)
                    Return hr
                End If

            End If
            ' The three enable calls do not check their HRESULTs, so a failure here does not stop
            ' configuration.
            If EnableMouseHighlight Then
                hr = _videoSettings.put_EnableMouseHighlight(1)

            Else
                hr = _videoSettings.put_EnableMouseHighlight(0)

            End If
            If EnableMouseRightClick Then
                hr = _videoSettings.put_EnableMouseRightClick(1)

            Else
                hr = _videoSettings.put_EnableMouseRightClick(0)

            End If


            If EnableMouseLeftClick Then
                hr = _videoSettings.put_EnableMouseLeftClick(1)

            Else
                hr = _videoSettings.put_EnableMouseLeftClick(0)

            End If

            ' Highlight, right-click and left-click settings follow, and each one stops this
            ' method on its first failing call.
            hr = ConfigureMouseHighlight()
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at configure  audio video muxer options" & hr.ToString)

                Return hr
            End If
            hr = ConfigureCaptureMouseRightClick()

            If hr < 0 Then
                Return hr
            End If
            hr = ConfigureCaptureMouseLeftClick()

            If hr < 0 Then
                Return hr
            End If
            ' Mouse capture is only ever switched off here; True leaves the filter's setting
            ' untouched.
            If Not _captureMouse Then
                hr = _videoSettings.put_CaptureMouse(False)

                If hr < 0 Then
                    RaiseEvent OnWriteLog("Failed at capture mouse set " & hr.ToString)

                    Return hr
                End If
            End If
            ' Only a non-empty region is sent, with the rectangle's X, Y, Width and Height going
            ' to put_Region as they are.
            If _recordingRegion <> emptyRectangle Then

                hr = _videoSettings.put_Region(_recordingRegion.X, _recordingRegion.Y, _recordingRegion.Width, _recordingRegion.Height)

                If hr < 0 Then

                    RaiseEvent OnWriteLog("Failed at put_region " & hr.ToString)

                    Return hr


                End If
            End If

            ' The three overlay enable flags are sent without checking their HRESULTs.
            hr = _videoSettings.put_EnableDateTimeOverlay(IsToShowDateTimeOverlay)

            hr = _videoSettings.put_EnableElapsedTimeOverlay(IsToShowElapseTime)

            hr = _videoSettings.put_EnableTextOverlays(IsToShowTextOverlays)

            Dim position_x As Integer = 0
            Dim position_y As Integer = 0
            Dim text_right_max As Integer = 0
            Dim text_bottom_max As Integer = 0

            ' Date/time formatting is sent only when the flag is exactly 1: first the format
            ' number, then the custom format string from GetDateTimeFormatString.
            If IsToShowDateTimeOverlay = 1 Then
                hr = _videoSettings.put_DateTimeFormat(DateTimeFormatNumber)
                If hr < 0 Then
                    RaiseEvent OnWriteLog("Exception in the put_DateTimeFormat while saving recording" & hr.ToString)
                    Return hr
                End If

                hr = _videoSettings.put_DateTimeFormatString(GetDateTimeFormatString())
                If hr < 0 Then
                    RaiseEvent OnWriteLog("Exception in the put_DateTimeFormatString while saving recording" & hr.ToString)
                    Return hr
                End If

            End If

            ' The date/time and elapsed-time displays share one overlay box, so it is placed when
            ' either flag is 1.
            If IsToShowDateTimeOverlay = 1 Or IsToShowElapseTime = 1 Then

                'The date time overlay and elapse time is enabled so check 
                If Not IsNothing(_struDateTimeOverlay) Then
                    ' rcTextPosition holds percentages of the region here.
                    ' GetCalculatedBottomRightCoordinates turns them into pixels and fills the
                    ' right and bottom limits in place.
                    position_x = _struDateTimeOverlay.rcTextPosition.Left
                    position_y = _struDateTimeOverlay.rcTextPosition.Top
                    GetCalculatedBottomRightCoordinates(position_x, position_y, text_right_max, text_bottom_max, _struDateTimeOverlay, True)
                    ' Passes the whole structure field by field, ending with the face name pointer
                    ' set up in DateTimeOverlayPtr.
                    hr = _videoSettings.put_DateTimeOverlay(_struDateTimeOverlay.strText, _struDateTimeOverlay.lDuration, position_x, position_y, text_right_max, text_bottom_max, _
                                                            _struDateTimeOverlay.bEnableBackground, _struDateTimeOverlay.bEnableOutline, _struDateTimeOverlay.bEnableShadow, _struDateTimeOverlay.TextColorRed, _struDateTimeOverlay.TextColorGreen, _struDateTimeOverlay.TextColorBlue, _struDateTimeOverlay.BkColorRed, _
                                                            _struDateTimeOverlay.BkColorGreen, _struDateTimeOverlay.BkColorBlue, _struDateTimeOverlay.OutlineColorRed, _struDateTimeOverlay.OutlineColorGreen, _struDateTimeOverlay.OutlineColorBlue, _struDateTimeOverlay.ShadowColorRed, _
                                                            _struDateTimeOverlay.ShadowColorGreen, _struDateTimeOverlay.ShadowColorBlue, _struDateTimeOverlay.iShadowOffsetX, _struDateTimeOverlay.iShadowOffsetY, _struDateTimeOverlay.BkOpacity, _struDateTimeOverlay.iBkRightMargin, _struDateTimeOverlay.uFormat, _struDateTimeOverlay.objLogFont.lfHeight, _struDateTimeOverlay.objLogFont.lfWidth, _
                                                            _struDateTimeOverlay.objLogFont.lfEscapement, _struDateTimeOverlay.objLogFont.lfOrientation, _struDateTimeOverlay.objLogFont.lfWeight, _struDateTimeOverlay.objLogFont.lfItalic, _struDateTimeOverlay.objLogFont.lfUnderline, _struDateTimeOverlay.objLogFont.lfStrikeOut, _struDateTimeOverlay.objLogFont.lfCharSet, _
                                                             _struDateTimeOverlay.objLogFont.lfOutPrecision, _struDateTimeOverlay.objLogFont.lfClipPrecision, _struDateTimeOverlay.objLogFont.lfQuality, _struDateTimeOverlay.objLogFont.lfPitchAndFamily, _struDateTimeOverlay.objLogFont.lfFaceName)

                End If

            End If
            Console.WriteLine()
            'TEXT OVERLAY SECTION 

            If IsToShowTextOverlays = 1 Then
                'check the linked list which has the list of text overlays
                If Not IsNothing(_struTextOverlay) Then
                    ' First counts the checked overlays so the filter knows how many slots to
                    ' expect. Unchecked entries are later skipped without using a slot.
                    Dim textOverlayCount As Integer = 0
                    For i = 0 To _struTextOverlay.Length - 1
                        If _struTextOverlay(i).IsChecked Then
                            textOverlayCount += 1
                        End If
                    Next
                    If textOverlayCount > 0 Then
                        hr = _videoSettings.put_TextOverlayCount(textOverlayCount)
                        ' Reset so the counter now numbers the slots being sent. Example: entries
                        ' checked, unchecked, checked give a count of 2 and are sent as slots 0
                        ' and 1.
                        textOverlayCount = 0
                        'Loop through all the text overlays
                        For i = 0 To _struTextOverlay.Length - 1


                            position_x = _struTextOverlay(i).rcTextPosition.Left
                            position_y = _struTextOverlay(i).rcTextPosition.Top
                            ' Placement is computed for every entry, checked or not, and the ByRef
                            ' position values are overwritten each time.
                            GetCalculatedBottomRightCoordinates(position_x, position_y, text_right_max, text_bottom_max, _struTextOverlay(i), False)

                            If _struTextOverlay(i).IsChecked Then
                                ' The overlay text and the font name are each copied into new
                                ' CoTaskMem strings for this call.
                                hr = _videoSettings.put_TextOverlay(textOverlayCount, StringToCoTaskMemAuto(_struTextOverlay(i).actualString), _struTextOverlay(i).lDuration, position_x, _
                                                                     position_y, text_right_max, text_bottom_max, _
                                                                     _struTextOverlay(i).bEnableBackground, _struTextOverlay(i).bEnableOutline, _struTextOverlay(i).bEnableShadow, _struTextOverlay(i).TextColorRed, _struTextOverlay(i).TextColorGreen, _
                                                                    _struTextOverlay(i).TextColorBlue, _struTextOverlay(i).BkColorRed, _struTextOverlay(i).BkColorGreen, _struTextOverlay(i).BkColorBlue, _struTextOverlay(i).OutlineColorRed, _
                                                                    _struTextOverlay(i).OutlineColorGreen, _struTextOverlay(i).OutlineColorBlue, _struTextOverlay(i).ShadowColorRed, _struTextOverlay(i).ShadowColorGreen, _struTextOverlay(i).ShadowColorBlue, _
                                                                    _struTextOverlay(i).iShadowOffsetX, _struTextOverlay(i).iShadowOffsetY, _struTextOverlay(i).BkOpacity, _struTextOverlay(i).iBkRightMargin, _
                                                                   _struTextOverlay(i).uFormat, _struTextOverlay(i).objLogFont.lfHeight, _struTextOverlay(i).objLogFont.lfWidth, _struTextOverlay(i).objLogFont.lfEscapement, _struTextOverlay(i).objLogFont.lfOrientation, _
                                                                    _struTextOverlay(i).objLogFont.lfWeight, _struTextOverlay(i).objLogFont.lfItalic, _struTextOverlay(i).objLogFont.lfUnderline, _struTextOverlay(i).objLogFont.lfStrikeOut, _struTextOverlay(i).objLogFont.lfCharSet, _
                                                                    _struTextOverlay(i).objLogFont.lfOutPrecision, _struTextOverlay(i).objLogFont.lfClipPrecision, _struTextOverlay(i).objLogFont.lfQuality, _struTextOverlay(i).objLogFont.lfPitchAndFamily, StringToCoTaskMemAuto(_struTextOverlay(i).FontName))

                                textOverlayCount += 1

                            End If

                        Next
                    End If


                End If

            End If

            'Time lappse 
            hr = _videoSettings.put_EnableTimeLapse(IsTimeLapse)
            ' The time-lapse frame rate is sent only when time lapse is on, and neither call's
            ' HRESULT is checked.
            If IsTimeLapse = 1 Then
                hr = _videoSettings.put_TimeLapseFrameRate(dbTimeLapseFrameRate)
            End If
            ' Sends the byte from BoostScreenRecordingPerformance. This runs after the earlier
            ' put_BoostPerformance(1) made when _boostPerformance is set, so it is the last value
            ' sent for that setting.
            hr = _videoSettings.put_BoostPerformance(BoostScreenRecordingPerformance)
            If hr < 0 Then

                RaiseEvent OnWriteLog("Failed at put.boost performance" & hr.ToString)
                Return hr

            End If

            ' Elapsed-time text and locale are optional; an empty string skips the call.
            If Not String.IsNullOrEmpty(_elapsedTimeString) Then
                Dim elapsedTimeText As IntPtr = StringToCoTaskMemAuto(_elapsedTimeString)
                hr = _videoSettings.put_ElapsedTimeString(elapsedTimeText)
                If hr < 0 Then
                    RaiseEvent OnWriteLog("error in put_elapse time string " & hr.ToString)
                    Return hr
                End If
            End If


            If Not String.IsNullOrEmpty(_applicationLocaleLanguage) Then
                hr = _videoSettings.put_Locale(_applicationLocaleLanguage)
                If hr < 0 Then
                    RaiseEvent OnWriteLog("error in put_locale" & hr.ToString)
                    Return hr
                End If
            End If

        Catch ex As Exception
            RaiseEvent OnWriteLog("exception in ConfigureVideoSettings" & ex.ToString)
            Return E_FAIL
        End Try


        Return 0
    End Function

    ''' <summary>
    ''' Creates the screen capture filter from a class id returned by CryptoUtilities.Protector and
    ''' casts it to IBaseFilter and IDSScreenCaptureSettings. It then sets up image overlays, adds
    ''' the filter to the graph under _videoCaptureDevice, and applies ConfigureVideoSettings. Each
    ''' step writes a log line whose text comes from the same lookup. Returns the first failing
    ''' HRESULT, or E_FAIL on an exception.
    ''' </summary>
    Private Function ConfigureCaptureVideoDevice() As Integer
        Dim filterGuid As Guid = Nothing
        Dim filterObject As Object
        Dim filterType As Type

        Try
            filterGuid = New Guid(CryptoUtilities.Protector.DecryptLookupString(6226))
            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6306))

            ' Type.GetTypeFromCLSID plus Activator.CreateInstance creates the COM object. An
            ' unregistered class shows up as an exception, which is caught below and returned as
            ' E_FAIL.
            filterType = Type.GetTypeFromCLSID(filterGuid)
            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6418))

            filterObject = Activator.CreateInstance(filterType)
            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6488))

            _videoCaptureFilter = CType(filterObject, IBaseFilter)
            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6608))

            _videoSettings = DirectCast(_videoCaptureFilter, IDSScreenCaptureSettings)

            ' Image overlays are set up before the filter joins the graph. That call's result is
            ' not checked, so overlay errors appear only in the log.
            ConfigureImageOverlays()

            hr = _graphBuilder.AddFilter(_videoCaptureFilter, _videoCaptureDevice)
            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6684))

            If hr < 0 Then
                _isGraphBuilt = False
                RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6736) & hr.ToString)
                Return hr
            End If

            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6912))
            ' Called after AddFilter, so the filter is already in the graph when its settings are
            ' applied.
            hr = ConfigureVideoSettings(_videoCaptureFilter)
            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(6964))

            If hr < 0 Then
                RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(7024) & hr.ToString)
                Return hr
            End If

            ' The graph counts as built only once the filter is in the graph and every setting was
            ' applied.
            _isGraphBuilt = True

            filterGuid = Nothing
            filterObject = Nothing
            filterType = Nothing

            Return 0
        Catch ex As Exception
            RaiseEvent OnWriteLog(CryptoUtilities.Protector.DecryptLookupString(7198) & ex.ToString)
            Return E_FAIL
        End Try

    End Function

    ''' <summary>
    ''' returns the rectangle covering all the given rectangles
    ''' </summary>
    Private Function GetTotalRectangleArea(ByVal rectList As List(Of Rect)) As Rect

        ' Starts from an all-zero Rect and widens it for each rectangle, so the origin is always
        ' inside the result. Example: boxes (100,50,300,150) and (400,200,500,260) give
        ' (0,0,500,260). An empty or Nothing list returns the all-zero Rect.
        Dim rect As New Rect
        If Not IsNothing(rectList) AndAlso rectList.Count > 0 Then
            For i As Integer = 0 To rectList.Count - 1
                If rect.Left > rectList(i).Left Then rect.Left = rectList(i).Left
                If rect.Top > rectList(i).Top Then rect.Top = rectList(i).Top
                If rect.Right < rectList(i).Right Then rect.Right = rectList(i).Right
                If rect.Bottom < rectList(i).Bottom Then rect.Bottom = rectList(i).Bottom

            Next


        End If

        Return rect

    End Function

    ''' <summary>
    ''' A function to set the image overlay configuration by passing the required parameters 
    ''' </summary>
    ''' <returns>The HRESULT indicates whether the function is successfully completed or not</returns>

    Private Function ConfigureImageOverlays() As Integer

        ' Sends the enable byte first and stops there when it is 0. Otherwise it sends one slot
        ' per entry in OverlayImages with the image's path, duration, placed box and transparency,
        ' then the union of all boxes. It finishes by making sure the graphics-factory option is
        ' set. There is no Return on the success path, so VB returns 0.
        Dim rect As Rect
        hr = _videoSettings.put_EnableImageOverlays(EnableImageOverlay)


        If hr < 0 Then

            RaiseEvent OnWriteLog("error in enable image overlay api" & hr.ToString)
            Return hr

        End If

        If EnableImageOverlay = 0 Then Return 0

        hr = _videoSettings.put_ImageOverlayCount(OverlayImages.Count)
        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed to set image overlay count" & hr.ToString)
            Return hr

        End If

        'store the total rect object here
        Dim rectList As New List(Of Rect)()

        'enumerate the list of rect
        For iCount As Integer = 0 To OverlayImages.Count - 1

            ' The image path is copied into a new CoTaskMem string for each image.
            Dim imageName As IntPtr = StringToCoTaskMemAuto(OverlayImages(iCount).Path)
            ' GetCalculatedBoxPositions places the box inside _recordingRegion. The box is added
            ' to rectList before hr is checked, so a failed slot still sits in the list when the
            ' method returns.
            rect = GetCalculatedBoxPositions(OverlayImages(iCount).Height, OverlayImages(iCount).Width, OverlayImages(iCount))
            hr = _videoSettings.put_ImageOverlay(iCount, imageName, OverlayImages(iCount).Duration, rect.Left, rect.Top, rect.Right, rect.Bottom,
                                                 OverlayImages(iCount).TransparencyLevel)

            rectList.Add(rect)
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed to add image overlay for index" & hr.ToString & "i count " & iCount.ToString)
                Return hr
            End If
            imageName = IntPtr.Zero
        Next

        'now find out the calculated area of al the rectangles using the list of rects 
        TotalOverlayRectangleArea = GetTotalRectangleArea(rectList)

        ' The union box is sent in the same region-relative pixels as each slot.
        hr = _videoSettings.put_ImageOverlayTotalRectangleArea(TotalOverlayRectangleArea.Left, TotalOverlayRectangleArea.Top, TotalOverlayRectangleArea.Right, TotalOverlayRectangleArea.Bottom)
        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed to set image total rectangle overlay area " & hr.ToString)
            Return hr
        End If

        Dim graphicsLibrary As Byte = 0
        ' Reads the current graphics-factory value and writes EnableImageOverlay only while it is
        ' still 0, so a non-zero value set earlier is kept.
        hr = _videoSettings.get_UseGraphicsFactory(graphicsLibrary)

        'if value is not set then set value to graphic library
        If graphicsLibrary = 0 Then
            hr = _videoSettings.put_UseGraphicsFactory(EnableImageOverlay)
        End If

        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed to set graphics factory value" & hr.ToString)
            Return hr

        End If

        hr = _videoSettings.get_UseGraphicsFactory(graphicsLibrary)

    End Function
    ''' <summary>
    ''' Method to start the recording
    ''' </summary>
    ''' <returns>An integer value rerpresenting the operation is successful or failed</returns>
    ''' 
    Public Overridable Function StartRecording() As Integer

        ' Takes IMediaControl from the current graph, runs it, and reports the output path;
        ' nothing happens if recording is already on. ConstructCaptureGraph must have built
        ' _graphBuilder first. Exceptions are logged and E_FAIL is returned.
        Try

            If Not _isRecording Then
                _mediaControlObj = CType(_graphBuilder, IMediaControl)
                hr = _mediaControlObj.Run()

                ' With two audio devices and any format other than WEBM, the graph is stopped and
                ' run again straight away. hr then holds the second Run's result, which is the one
                ' checked below.
                If _selectedOutputVideoFormat <> VideoFormats.WEBM AndAlso IsDualAudioRecording() Then
                    'try pause and then running as workaround for 99% dual audio recording
                    hr = _mediaControlObj.Stop()
                    hr = _mediaControlObj.Run()
                End If

                If hr < 0 Then

                    RaiseEvent OnWriteLog("Failed at start recording" & hr.ToString)
                    Return hr
                Else
                    ' The reported name comes from GetOutputFilename, which may also store the
                    ' default file name as a side effect.
                    RaiseEvent OnRecordingStarted(GetOutputFilename())

                End If


                ' Set only on success. A failing Run returns before the flag changes, so
                ' StartRecording can be called again.
                _isRecording = True
            End If

        Catch ex As Exception

            RaiseEvent OnWriteLog("Exception while starting recording" & ex.ToString)
            Return E_FAIL
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' True only for exactly two configured devices; one, three or a Nothing list count as not
    ''' dual.
    ''' </summary>
    Private Function IsDualAudioRecording() As Boolean
        If IsNothing(_audioCaptureDevices) OrElse _audioCaptureDevices.Count <> 2 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Method to stop the Recording
    ''' </summary>
    ''' <returns>An integer value representing the result of the execution of the method.</returns>
    ''' 

    Public Overridable Function StopRecording(Optional ByVal allowStopGraph As Boolean = True) As Integer
        ' Applies to both running and paused recordings and otherwise returns 0 without touching
        ' the graph. It blocks the calling thread for 500 ms before stopping. With allowStopGraph
        ' False the graph is left in its current state, while the flags and events still change.
        If _isRecording OrElse _isRecordingPaused Then


            System.Threading.Thread.Sleep(500)

            If allowStopGraph Then
                hr = _mediaControlObj.Stop()
            End If
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at stoped recording" & hr.ToString)
                Return hr
            End If
            _isRecording = False
            _isRecordingStopped = True
            _isRecordingPaused = False

            ' With peak detection on, NoAudioSampleReceived is raised at every stop, before
            ' OnRecordingStopped.
            If _detectAudioPeak Then
                RaiseEvent NoAudioSampleReceived()
            End If
            RaiseRecordingStopped()

        End If

        Return 0
    End Function

    Protected Sub RaiseRecordingStopped()
        ' Always reports True along with the current output list, which is Nothing if no file was
        ' ever added.
        RaiseEvent OnRecordingStopped(_outputFileList, True)
    End Sub
    'function which provides the recorder to pause the recording
    Public Overridable Function PauseRecording() As Integer
        ' Only a running recording can pause. OnRecordingPaused is raised before the flags move
        ' from recording to paused.
        If _isRecording Then
            hr = _mediaControlObj.Pause()
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at pause recording" & hr.ToString)
                Return hr
            End If
            RaiseEvent OnRecordingPaused()
            _isRecordingPaused = True
            _isRecording = False
        End If
        Return 0

    End Function
    ''' <summary>
    ''' Method to resume the recording on the paused state
    ''' </summary>
    ''' <returns>an integer value rerpresenting the result value whether the function is successfully executed </returns>

    Public Overridable Function ResumeRecording() As Integer

        ' Only a paused recording resumes: the graph runs again, OnRecordingResumed is raised, and
        ' the flags flip back.
        If _isRecordingPaused Then
            hr = _mediaControlObj.Run()
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at resume recording" & hr.ToString)
                Return hr
            End If

            RaiseEvent OnRecordingResumed()

            _isRecordingPaused = False
            _isRecording = True
        End If

        Return 0
    End Function

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Renders a file to the given windows handle
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="wndHandle"></param>
    ''' <returns></returns>
    ''' 

    Public Function RenderFile(ByVal fileName As String, ByVal wndHandle As IntPtr) As Integer
        'force clean up before opening other source
        Me.CleanUpGraph()

        ' Playback first releases any capture or playback graph through CleanUpGraph, which also
        ' empties the audio device list, and then builds a new FilterGraph.
        _graphBuilder = CType(New FilterGraph(), IGraphBuilder)

        Dim pMediaDet As DSMediaDetExLib.IMediaDetEx = Nothing

        Try

            ' A media detector COM object is created from this class id and registered on the new
            ' graph before RenderFile runs. The Finally block releases it on every exit.
            Dim classId As New Guid("65BD0711-24D2-4FF7-9324-ED2E5D3ABAFA")
            pMediaDet = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(classId)), DSMediaDetExLib.IMediaDetEx)

            ' Chooses between two application name strings based on _captureApplicationName, which
            ' is private and set only at its declaration.
            If (_captureApplicationName = "MeldanixVideoRecorder") Then
                hr = pMediaDet.SetApplicationName("MeldanixVideoRecorder")

            Else
                hr = pMediaDet.SetApplicationName("ScreenCaptureRecorder")
            End If

            hr = pMediaDet.ResetAllExceptRecommendedDecoders()
            hr = pMediaDet.RegisterGraph(_graphBuilder)

            Try
                ' An AccessViolationException from the native render call becomes a fixed failure
                ' HRESULT; any other exception leaves the method.
                hr = _graphBuilder.RenderFile(fileName, Nothing)

            Catch ex2 As AccessViolationException
                Return &H80040218
            End Try


            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed to render file" & hr.ToString)
                Return hr
            End If

            ' Both interfaces are casts of the new graph and replace the references CleanUpGraph
            ' set to Nothing.
            _mediaControlObj = CType(_graphBuilder, IMediaControl)
            _mediaEvent = CType(_graphBuilder, IMediaEventEx)

            ' The flags are set before SetNotifyWindow and Run, so a failure in either still
            ' leaves _isRendering True for StopRendering to act on.
            _isRendering = True
            _isRenderingStopped = False

            ' Graph events are posted to wndHandle as WM_GRAPHNOTIFY, and the receiver reads them
            ' through the IMediaEventEx passed in OnRenderingStarted.
            hr = _mediaEvent.SetNotifyWindow(wndHandle, WM_GRAPHNOTIFY, IntPtr.Zero)
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed setting notifywindow property" & hr.ToString)
                Return hr
            End If

            hr = _mediaControlObj.Run()
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed starting graph" & hr.ToString)
                Return hr
            End If

            RaiseEvent OnRenderingStarted(_mediaEvent)

        Finally

            If pMediaDet IsNot Nothing Then
                Marshal.ReleaseComObject(pMediaDet)
                pMediaDet = Nothing
            End If

        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Renders a file with the given audio renderer filter name
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="wndHandle"></param>
    ''' <returns></returns>
    Public Function RenderFile(ByVal fileName As String, ByVal wndHandle As IntPtr, ByVal nameOfRenderer As String) As Integer
        ' Plays a file through a chosen audio renderer. It renders the file normally, finds the
        ' filter named Default DirectSound Device and takes the pin feeding it. It then swaps that
        ' renderer for the chosen device and renders the pin again. A default or empty device name
        ' goes to the two-argument overload instead.
        Dim devices() As DsDevice = Nothing
        Dim moduleInstance As Object = Nothing
        Dim audioRender As IBaseFilter = Nothing
        Dim defaultPlaybackFilter As IBaseFilter = Nothing
        Dim rendererInputPin As IPin = Nothing
        Dim connectedPin As IPin = Nothing
        Dim deviceGuid As Guid
        Dim deviceIndex As Integer = 0
        Dim iPinEnum As IEnumPins = Nothing
        Dim pinInfo As PinInfo
        Dim iPins(1) As IPin
        Dim isDefault As Boolean
        Dim deviceList As List(Of DeviceEnumerator.AudioDeviceInfo) = New List(Of DeviceEnumerator.AudioDeviceInfo)()

        deviceGuid = GetType(IBaseFilter).GUID
        Dim audioDeviceEnumerator As DeviceEnumerator = New DeviceEnumerator()

        ' On Vista or later, devices come from DeviceEnumerator, where each is identified by its
        ' friendly name followed by its GUID. Earlier systems use the DirectShow audio renderer
        ' category and SearchDevice.
        If IsWindowsVista() Then
            deviceList = audioDeviceEnumerator.GetAudioDeviceInfo(AudioDeviceType.Render)
        Else
            devices = DirectShowLib.DsDevice.GetDevicesOfCat(FilterCategory.AudioRendererCategory)
        End If


        'find the default playback filter

        If IsWindowsVista() Then


            ' If no entry matches, deviceIndex stays 0 and the first device in the list is used.
            For i As Integer = 0 To deviceList.Count - 1
                If nameOfRenderer.Trim().Equals(deviceList(i).DeviceFriendlyName + deviceList(i).DeviceGuid) OrElse nameOfRenderer.Trim().Contains(deviceList(i).DeviceFriendlyName + deviceList(i).DeviceGuid) Then
                    deviceIndex = i
                    Exit For
                End If

            Next


        Else
            deviceIndex = SearchDevice(nameOfRenderer.Trim(), devices)
        End If

        ' On Vista or later, the matched device is checked against the system's default render
        ' device; if it is the default, the file plays through the plain overload.
        If IsWindowsVista() AndAlso deviceList.Count > 0 AndAlso deviceIndex >= 0 Then
            isDefault = audioDeviceEnumerator.IsDefaultAudioDevice(AudioDeviceType.Render, deviceList(deviceIndex).DeviceGuid)
        Else
            ' Before Vista, both index 0 and the negative E_FAIL count as default, so an unknown
            ' name also plays through the plain overload.
            isDefault = deviceIndex <= 0
        End If
        'if the default audiorenderer
        If isDefault OrElse nameOfRenderer = String.Empty Then
            ' The device array is cleared before handing off; the other overload runs its own
            ' CleanUpGraph.
            If devices IsNot Nothing Then
                Array.Clear(devices, 0, devices.Length)
            End If

            Return Me.RenderFile(fileName, wndHandle)
        End If


        'force clean up before opening other source
        Me.CleanUpGraph()

        _graphBuilder = CType(New FilterGraph(), IGraphBuilder)

        Try

            ' The file is first rendered along the default audio path, and the renderer is swapped
            ' afterwards.
            hr = _graphBuilder.RenderFile(fileName, Nothing)

        Catch ex2 As AccessViolationException
            Return &H80040218
        End Try


        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed to render the filer " & hr.ToString)
            Return hr
        End If

        'get the default audio renderer filter 
        hr = _graphBuilder.FindFilterByName("Default DirectSound Device", defaultPlaybackFilter)
        ' FindFilterByName looks up the renderer that RenderFile inserted, by that exact filter
        ' name; a graph without that filter fails here.
        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed ti find filter by name " & hr.ToString)
            Return hr
        End If

        'enumerate pins
        hr = defaultPlaybackFilter.EnumPins(iPinEnum)
        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed to enum pins " & hr.ToString)
            Return hr
        End If


        ' Takes the first input pin of the default renderer. The loop ends when Next yields no
        ' pin.
        Do 'loop to iterate through pins

            iPinEnum.Next(1, iPins, 0)

            If iPins(0) Is Nothing Then Exit Do
            iPins(0).QueryPinInfo(pinInfo)

            '1 is output 0 is input
            If pinInfo.dir = PinDirection.Input Then

                rendererInputPin = iPins(0)
                Exit Do

            End If


        Loop

        If rendererInputPin IsNot Nothing Then

            ' ConnectedTo returns the upstream output pin that feeds the default renderer. It is
            ' kept so it can be rendered again after the swap.
            hr = rendererInputPin.ConnectedTo(connectedPin)

            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed to connect pin " & hr.ToString)
                Return hr
            End If
            ' Removing the filter disconnects that pin, leaving it free for Render to connect to
            ' the new device.
            hr = _graphBuilder.RemoveFilter(defaultPlaybackFilter)
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at the remove filter  " & hr.ToString)
                Return hr
            End If

            'find the audio renderer with the name

            If IsWindowsVista() Then
                ' Vista devices already carry a filter; earlier systems bind the chosen moniker,
                ' as ConfigureCaptureAudioDevice does.
                audioRender = deviceList(deviceIndex).DeviceFilter
            Else
                Dim devicesMoniker As IMoniker = devices(deviceIndex).Mon
                devicesMoniker.BindToObject(Nothing, Nothing, deviceGuid, moduleInstance)
                audioRender = CType(moduleInstance, IBaseFilter)
            End If

            'add devices

            hr = _graphBuilder.AddFilter(audioRender, nameOfRenderer)
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed to add audio render" & hr.ToString)
                Return hr
            End If

            ' Render builds a path from the free pin, trying filters already in the graph first,
            ' so it reaches the chosen device just added.
            hr = _graphBuilder.Render(connectedPin)
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed to render" & hr.ToString)
                Return hr
            End If

        End If ' null check

        If devices IsNot Nothing AndAlso devices.Length <> 0 Then
            Array.Clear(devices, 0, devices.Length)
            devices = Nothing

        End If


        ' Local COM references are released once the graph holds the filters it needs.
        If audioRender IsNot Nothing Then
            hr = Marshal.ReleaseComObject(audioRender)
            audioRender = Nothing
        End If

        If defaultPlaybackFilter IsNot Nothing Then
            hr = Marshal.ReleaseComObject(defaultPlaybackFilter)
            defaultPlaybackFilter = Nothing
        End If

        If iPins(0) IsNot Nothing Then
            hr = Marshal.ReleaseComObject(iPins(0))
            iPins(0) = Nothing
        End If

        If rendererInputPin IsNot Nothing Then
            hr = Marshal.ReleaseComObject(rendererInputPin)
            rendererInputPin = Nothing
        End If

        If connectedPin IsNot Nothing Then
            hr = Marshal.ReleaseComObject(connectedPin)
            connectedPin = Nothing
        End If

        If iPinEnum IsNot Nothing Then
            hr = Marshal.ReleaseComObject(iPinEnum)
            iPinEnum = Nothing
        End If

        If deviceGuid <> Nothing Then
            deviceGuid = Nothing
        End If

        ' As in the plain overload, control and events come from casts of the new graph, and
        ' notifications go to wndHandle.
        _mediaControlObj = CType(_graphBuilder, IMediaControl)
        _mediaEvent = CType(_graphBuilder, IMediaEventEx)

        hr = _mediaEvent.SetNotifyWindow(wndHandle, WM_GRAPHNOTIFY, IntPtr.Zero)
        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed to set notify window " & hr.ToString)
            Return hr
        End If


        ' Writes the finished graph to a .grf file through Xml2Dex before running it.
        Dim xml As IXml2Dex = CType(New Xml2Dex(), IXml2Dex)

        hr = xml.WriteGrfFile(_graphBuilder, "C:\somegraph.grf")

        If xml IsNot Nothing Then
            hr = Marshal.ReleaseComObject(xml)
            xml = Nothing
        End If

        ' Unlike the plain overload, _isRendering is set only after Run succeeds, and
        ' _isRenderingStopped keeps its earlier value.
        hr = _mediaControlObj.Run()

        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed at start recording" & hr.ToString)
            Return hr
        End If

        _isRendering = True

        RaiseEvent OnRenderingStarted(_mediaEvent)

        Return 0

    End Function
    ''' <summary>
    ''' Stops rendering
    ''' </summary>
    ''' <returns></returns>
    Public Function StopRendering() As Integer
        ' Stops only an active playback and ignores an AccessViolationException from Stop.
        ' CleanUpGraph and OnRenderingStopped then run in every case, even when nothing was
        ' playing.
        If _isRendering AndAlso _mediaControlObj IsNot Nothing Then
            Try
                hr = _mediaControlObj.Stop()
            Catch ex As AccessViolationException
                ' noop
            End Try

            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at stop rendering " & hr.ToString)
                Return hr
            End If

            _isRenderingStopped = True
            _isRendering = False

        End If

        Me.CleanUpGraph()

        RaiseEvent OnRenderingStopped()
        Return 0
    End Function
    ''' <summary>
    ''' Pauses rendering
    ''' </summary>
    ''' <returns></returns>
    Public Function PauseRendering() As Integer
        ' Pauses only while playing, but OnRenderingPaused is raised whether or not anything was
        ' paused.
        If _isRendering AndAlso _mediaControlObj IsNot Nothing Then

            hr = _mediaControlObj.Pause()
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at pause rendering " & hr.ToString)
                Return hr
            End If

            _isRenderingPaused = True

        End If

        RaiseEvent OnRenderingPaused()
        Return 0

    End Function

    ''' <summary>
    ''' Resumes rendering
    ''' </summary>
    ''' <returns></returns>
    Public Function ResumeRendering() As Integer
        ' Runs the graph again only if a pause was recorded. _isRenderingPaused is left True, and
        ' OnRenderingResumed is raised in every case.
        If _isRenderingPaused AndAlso _mediaControlObj IsNot Nothing Then
            hr = _mediaControlObj.Run()
            If hr < 0 Then
                RaiseEvent OnWriteLog("Failed at resume rendering " & hr.ToString)
                Return hr
            End If

        End If

        RaiseEvent OnRenderingResumed()
        Return 0

    End Function
    ''' <summary>
    ''' retunrs the duration of the video recorded in seconds
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    Public Function GetRecordedFileDuration(ByVal fileName As String) As Double
        ' Builds a separate throwaway graph just to read the duration, leaving the recording or
        ' playback graph untouched. Returns seconds on success, or a negative HRESULT converted to
        ' Double on failure.
        Dim pGraph As IGraphBuilder = Nothing
        Dim duration As Long = 0

        pGraph = CType(New FilterGraph(), IGraphBuilder)
        Try

            hr = pGraph.RenderFile(fileName, Nothing)

        Catch ex2 As AccessViolationException
            'do nothing
            Return &H80040218
        End Try

        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed at stoped recording" & hr.ToString)
            Return hr
        End If

        ' The throwaway graph's seeking interface is stored in the shared field and released
        ' before a successful return.
        _mediaSeekingObj = CType(pGraph, IMediaSeeking)

        hr = _mediaSeekingObj.GetDuration(duration)
        If hr < 0 Then
            RaiseEvent OnWriteLog("Failed at get duration" & hr.ToString)
            Return hr
        End If

        If pGraph IsNot Nothing Then
            Marshal.ReleaseComObject(pGraph)
            pGraph = Nothing
        End If

        If _mediaSeekingObj IsNot Nothing Then
            Marshal.ReleaseComObject(_mediaSeekingObj)
            _mediaSeekingObj = Nothing

        End If

        ' IMediaSeeking reports duration in 100-nanosecond units by default, hence the division by
        ' 10,000,000; for example, 125,000,000 becomes 12.5 seconds.
        Return duration / 10000000
    End Function
    ''' <summary>
    ''' Cancels recording
    ''' </summary>
    ''' <returns></returns>
    Public Function CancelRecording() As Integer

        Try


            ' Stops a running or paused recording and resets all three flags. It raises OnCancel
            ' instead of OnRecordingStopped, and only AccessViolationException is caught.
            If _isRecording Or _isRecordingPaused Then
                hr = _mediaControlObj.Stop()
                If hr < 0 Then
                    RaiseEvent OnWriteLog("Failed at stoped recording" & hr.ToString)
                    Return hr
                End If
                _isRecording = False
                _isRecordingStopped = True
                _isRecordingPaused = False
                RaiseEvent OnCancel()
            End If


        Catch ex As AccessViolationException
            'do nothing
        End Try


        Return 0
    End Function
    ''' <summary>
    ''' Releases resources
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose

        ' Releases only the graph objects, through CleanUpGraph; state flags and stored settings
        ' stay as they were.
        Me.CleanUpGraph()

    End Sub


    ''' <summary>
    ''' Determines whether recording is started
    ''' </summary>
    ''' <returns></returns>
    Public Function IsRecordingStarted() As Boolean
        Return _isRecording
    End Function
    ''' <summary>
    ''' Determines whether recording is paused
    ''' </summary>
    ''' <returns></returns>
    Public Function IsRecordingPaused() As Boolean
        Return _isRecordingPaused
    End Function


    ''' <summary>
    ''' Determines whether current recording has stopped
    ''' </summary>
    ''' <returns>Boolean value true or false</returns>
    Public Function IsRecordingStopped() As Boolean
        Return _isRecordingStopped
    End Function

    ''' <summary>
    ''' Motion ending raises ScreenMonitoringStopped and motion starting raises
    ''' ScreenMonitoringStarted; any other message is ignored.
    ''' </summary>
    Protected Sub objMVMotionDetection_MVFilterMessage(ByVal message As Int32)

        Select Case message
            Case MotionMessage.MVMSG_MOTIONENDED
                RaiseEvent ScreenMonitoringStopped()
            Case MotionMessage.MVMSG_MOTIONSTARTED
                RaiseEvent ScreenMonitoringStarted()
        End Select
    End Sub

    ''' <summary>
    ''' Stores the region as given; an all-zero rectangle means no region.
    ''' </summary>
    Public Sub SetRecordRegion(ByVal region As System.Drawing.Rectangle)
        Dim emptyRectangle As Rectangle
        If _recordingRegion = emptyRectangle Then
            _recordingRegion = New Rectangle()
        End If

        _recordingRegion = region
    End Sub
    Public Sub ChangeLocation(ByVal x As Integer, ByVal y As Integer)
        Dim emptyRectangle As Rectangle

        ' Moves a live recording region. It acts only when a capture filter exists and a region
        ' was set, keeps the width and height, and sends the new origin at once. The put_Region
        ' result is not checked.
        If _videoSettings IsNot Nothing AndAlso _recordingRegion <> emptyRectangle Then
            _recordingRegion.X = x
            _recordingRegion.Y = y
            _videoSettings.put_Region(_recordingRegion.X, _recordingRegion.Y, _recordingRegion.Width, _recordingRegion.Height)
        End If
    End Sub
    Public Sub ChangeRecordingRegionSize(ByVal rect As Rectangle)
        Dim emptyRectangle As Rectangle
        ' Live counterpart of ChangeLocation for size and position together, under the same
        ' conditions.
        If _videoSettings IsNot Nothing AndAlso _recordingRegion <> emptyRectangle Then
            _recordingRegion.X = rect.X
            _recordingRegion.Y = rect.Y
            _recordingRegion.Width = rect.Width
            _recordingRegion.Height = rect.Height

            _videoSettings.put_Region(_recordingRegion.X, _recordingRegion.Y, _recordingRegion.Width, _recordingRegion.Height)
        End If
    End Sub

    ''' <summary>
    ''' changes the recording effects settings  for a recording
    ''' </summary>
    ''' <param name="HighlightMouse"></param>
    ''' <param name="EnableMouseLeftClick"></param>
    ''' <param name="EnableMouseRightClick"></param>

    Public Sub ChangeRecordingEffectsSettings(ByVal HighlightMouse As Boolean, ByVal EnableMouseLeftClick As Boolean, ByVal EnableMouseRightClick As Boolean)
        ' Reads the three current effect states from the filter and sends only those that differ
        ' from the request, so unchanged settings are not written again. Exceptions are logged
        ' along with the states read, then rethrown.
        Dim stateMouseHighlight As Boolean
        Dim stateMouseLeftButtonDown As Boolean
        Dim stateMouseRightButtonDown As Boolean
        hr = _videoSettings.get_EnableMouseHighlight(stateMouseHighlight)
        hr = _videoSettings.get_EnableMouseLeftClick(stateMouseLeftButtonDown)
        hr = _videoSettings.get_EnableMouseRightClick(stateMouseRightButtonDown)
        Try
            'mouse highlight
            If (HighlightMouse) Xor (stateMouseHighlight) Then
                If (HighlightMouse) Then
                    hr = _videoSettings.put_EnableMouseHighlight(1)
                Else
                    hr = _videoSettings.put_EnableMouseHighlight(0)

                    If hr < 0 Then
                        RaiseEvent OnWriteLog("Error in Put_EnableMouseHighlight " & hr.ToString)
                    End If
                End If


            End If

            If (EnableMouseLeftClick) Xor (stateMouseLeftButtonDown) Then
                If (EnableMouseLeftClick) Then
                    hr = _videoSettings.put_EnableMouseLeftClick(1)
                Else
                    hr = _videoSettings.put_EnableMouseLeftClick(0)

                    If hr < 0 Then
                        RaiseEvent OnWriteLog("Error in Put_EnableMouseLeftClick " & hr.ToString)
                    End If
                End If
            End If

            If (EnableMouseRightClick) Xor (stateMouseRightButtonDown) Then
                If (EnableMouseRightClick) Then
                    hr = _videoSettings.put_EnableMouseRightClick(1)
                Else
                    hr = _videoSettings.put_EnableMouseRightClick(0)

                    If hr < 0 Then
                        RaiseEvent OnWriteLog("Error in Put_EnableMouseRightClick " & hr.ToString)
                    End If
                End If
            End If
        Catch ex As Exception
            RaiseEvent OnWriteLog("Error in Put_EnableMouseRightClick " & ex.ToString & " " & stateMouseHighlight & " " & stateMouseLeftButtonDown & " " & stateMouseRightButtonDown)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Stores the highlight colour only when all three parts are within 0 to 255; for example,
    ''' (256, 0, 0) leaves all three unchanged. The colour reaches the filter when the graph is
    ''' built.
    ''' </summary>
    Public Sub SetMouseHightLightColor(ByVal pRed As Integer, ByVal pGreen As Integer, ByVal pBlue As Integer)
        If pRed < 0 Or pRed > 255 Or pGreen < 0 Or pGreen > 255 Or pBlue < 0 Or pBlue > 255 Then
            Exit Sub
        End If

        _MouseHightLightRed = pRed
        _MouseHightLightGreen = pGreen
        _MouseHightLightBlue = pBlue
    End Sub

    ''' <summary>
    ''' Same range rule as SetMouseHightLightColor, for the right-click marker colour.
    ''' </summary>
    Public Sub SetMouseRightClickColor(ByRef pRed As Integer, ByRef pGreen As Integer, ByRef pBlue As Integer)
        If (pRed < 0 Or pRed > 255 Or pGreen < 0 Or pGreen > 255 Or pBlue < 0 Or pBlue > 255) Then
            Exit Sub
        End If

        _MouseRightClickBlue = pBlue
        _MouseRightClickGreen = pGreen
        _MouseRightClickRed = pRed
    End Sub
    ''' <summary>
    ''' Same range rule for the left-click marker colour; the stored triple reaches the filter
    ''' during graph construction.
    ''' </summary>
    Public Sub SetMouseLeftClickColor(ByVal pRed As Integer, ByVal pGreen As Integer, ByVal pBlue As Integer)
        If pRed < 0 Or pRed > 255 Or pGreen < 0 Or pGreen > 255 Or pBlue < 0 Or pBlue > 255 Then
            Exit Sub
        End If

        _MouseLeftClickBlue = pBlue
        _MouseLeftClickGreen = pGreen
        _MouseLeftClickRed = pRed
    End Sub

    ''' <summary>
    ''' Returns the stored triple, which is 0, 0, 0 until a setter accepts a value.
    ''' </summary>
    Public Sub GetMouseLeftClickColor(ByRef pRed As Integer, ByRef pGreen As Integer, ByRef pBlue As Integer)

        pBlue = _MouseLeftClickBlue
        pGreen = _MouseLeftClickGreen
        pRed = _MouseLeftClickRed

    End Sub
    Public Sub SetMouseLeftButtonDownHighlightColor(ByVal pRed As Integer, ByVal pGreen As Integer, ByVal pBlue As Integer)
        If pRed < 0 Or pRed > 255 Or pGreen < 0 Or pGreen > 255 Or pBlue < 0 Or pBlue > 255 Then
            Exit Sub
        End If
        _mouseLeftButtonDownHighlightColorRed = pRed
        _mouseLeftButtonDownHighlightColorGreen = pGreen
        _mouseLeftButtonDownHighlightColorBlue = pBlue
    End Sub

    Public Sub GetMouseLeftButtonDownHighlightColor(ByRef pRed As Integer, ByRef pGreen As Integer, ByRef pBlue As Integer)
        pRed = _mouseLeftButtonDownHighlightColorRed
        pGreen = _mouseLeftButtonDownHighlightColorGreen
        pBlue = _mouseLeftButtonDownHighlightColorBlue
    End Sub

    Public Sub GetMouseRightButtonDownHighlightColor(ByRef pRed As Integer, ByRef pGreen As Integer, ByRef pBlue As Integer)
        pRed = _mouseRightButtonDownHighlightColorRed
        pGreen = _mouseRightButtonDownHighlightColorGreen
        pBlue = _mouseRightButtonDownHighlightColorBlue
    End Sub


    Public Sub SetMouseRightButtonDownHighlightColor(ByVal pRed As Integer, ByVal pGreen As Integer, ByVal pBlue As Integer)
        If pRed < 0 Or pRed > 255 Or pGreen < 0 Or pGreen > 255 Or pBlue < 0 Or pBlue > 255 Then
            Exit Sub
        End If
        _mouseRightButtonDownHighlightColorRed = pRed
        _mouseRightButtonDownHighlightColorGreen = pGreen
        _mouseRightButtonDownHighlightColorBlue = pBlue
    End Sub
    ''' <summary>
    ''' Constructs capture graph for media capture
    ''' </summary>
    ''' <returns>HRESULT value indicating success</returns>
    <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.LinkDemand, Unrestricted:=True)>
    Public Overridable Function ConstructCaptureGraph() As Integer

        ' Creates a fresh capture graph builder and filter graph. It then adds the screen source
        ' if video is on and the audio sources if audio is on, stopping at the first failure with
        ' its HRESULT. Settings are read now, so they must be set beforehand, and only
        ' StartRecording runs the graph.
        _captureGraphBuilder = CType(New CaptureGraphBuilder2, ICaptureGraphBuilder2)

        _graphBuilder = CType(New FilterGraph, IGraphBuilder)

        ' Video is configured first, so the screen filter and its overlays are in the graph before
        ' any audio filter is added.
        If _enableVideoCapturing Then

            'screen capture  video capture device source
            hr = ConfigureCaptureVideoDevice()

            If hr < 0 Then

                RaiseEvent OnWriteLog("Failed at configure capture video device" & hr.ToString)

                Return hr

            End If
        End If

        If _enableAudioCapturing Then

            'Audio source devices

            hr = ConfigureCaptureAudioDevice()

            If hr < 0 Then

                RaiseEvent OnWriteLog("Failed at configure capture audio device" & hr.ToString)
                Return hr
            End If
        End If

        Return 0
    End Function
    ''' <summary>
    ''' Reads the layered-window flag from the live capture filter. The filter must exist, or the
    ''' cast fails.
    ''' </summary>
    Public Function IsCaptureLayeredWindowsEnabled() As Byte
        Dim hr As Integer
        Dim graphSettings As IDSScreenCaptureSettings = Nothing
        Dim isLayeredWindowEnabled As Byte

        graphSettings = DirectCast(Me._videoCaptureFilter, IDSScreenCaptureSettings)
        hr = graphSettings.get_CaptureLayeredWindows(isLayeredWindowEnabled)

        If hr < 0 Then
            WriteLog("Layered state retrieval failed")
        End If

        graphSettings = Nothing

        Return isLayeredWindowEnabled
    End Function
    'new function for config file changes asf writer method    
    Protected Function ConfigureAsfWriter(ByRef configureAsfWriterObj As WindowsMediaLib.IConfigAsfWriter, ByVal prxPath As String) As Integer
        ' Loads a Windows Media profile from a .prx file and applies it to an ASF writer. The file
        ' is read whole and decoded as UTF-16, so the profile must be stored in that encoding.
        ' Profile manager failures are returned, and exceptions return E_FAIL.
        Dim singleProfileManagerInstance As WindowsMediaLib.IWMProfileManager = Nothing
        Dim noOfBytes As Integer = 0
        Dim wmProfileData As String = ""
        Dim wmProfile As WindowsMediaLib.IWMProfile = Nothing
        Dim filePtrStream As IO.FileStream = Nothing

        Try


            ' Each call creates its own profile manager and releases it after a successful
            ' configure.
            hr = WindowsMediaLib.WMUtils.WMCreateProfileManager(singleProfileManagerInstance)
            If hr < 0 Then
                WriteLog("Create profile manager failed" & hr.ToString())
                Return hr

            End If

            filePtrStream = IO.File.Open(prxPath, IO.FileMode.Open, IO.FileAccess.Read)
            noOfBytes = CInt(filePtrStream.Length)
            Dim arrayOfBytes() As Byte = New Byte(noOfBytes - 1) {}
            filePtrStream.Read(arrayOfBytes, 0, noOfBytes)
            wmProfileData = Encoding.Unicode.GetString(arrayOfBytes)
            arrayOfBytes = Nothing

            filePtrStream.Close()
            filePtrStream.Dispose()
            ' LoadProfileByData parses the profile text into an IWMProfile, which
            ' ConfigureFilterUsingProfile then applies to the writer.
            hr = singleProfileManagerInstance.LoadProfileByData(wmProfileData, wmProfile)

            If hr < 0 Then
                WriteLog("Loading user defined  profile failed" & hr.ToString)
                Return hr
            End If

            hr = configureAsfWriterObj.ConfigureFilterUsingProfile(wmProfile)
            If hr < 0 Then
                WriteLog("Configuring user defined profile failed" & hr.ToString)
                Return hr
            End If

            If singleProfileManagerInstance IsNot Nothing Then
                hr = Marshal.ReleaseComObject(singleProfileManagerInstance)
                singleProfileManagerInstance = Nothing
            End If

            If wmProfile IsNot Nothing Then
                hr = Marshal.ReleaseComObject(wmProfile)
                wmProfile = Nothing
            End If

            Return 0
        Catch ex As Exception
            RaiseEvent OnWriteLog("Configure asf writer failed" & ex.ToString())

            Return E_FAIL
        End Try



    End Function

    ''' <summary>
    ''' avoids an output file being accidentally overwritten
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="extension"></param>
    ''' <returns></returns>
    Protected Function ReturnUniqueFileName(ByVal fileName As String, ByVal extension As String) As String
        ' Builds folder\name.ext, using the storage path or the temp folder with trailing
        ' backslashes trimmed. If recording.wmv exists it tries recording_01.wmv, then
        ' recording_02.wmv, and so on until the name is free. The suffix is the number after a
        ' literal 0, so the tenth try is recording_010.
        Dim number As Integer = 1

        Dim name As String = String.Format("{0}", fileName)

        Dim myStoragePath As String

        If _storagePath = Nothing Then
            myStoragePath = _defaultStoragePath
        Else
            myStoragePath = _storagePath
        End If

        If Not File.Exists(String.Format("{0}\{1}.{2}", myStoragePath.TrimEnd("\"c), name, extension)) Then
            Return String.Format("{0}\{1}.{2}", myStoragePath.TrimEnd("\"c), name, extension)
        End If
        name = String.Format("{0}_0{1}", fileName, number)

        While File.Exists(String.Format("{0}\{1}.{2}", myStoragePath.TrimEnd("\"c), name, extension))
            number += 1
            name = String.Format("{0}_0{1}", fileName, number)
        End While

        'returns a unique name
        Return String.Format("{0}\{1}.{2}", myStoragePath.TrimEnd("\"c), name, extension)

    End Function


    ''' <summary>
    ''' Resets the filter to a known state before ConfigureVideoSettings applies the user's choices.
    ''' All three effects are turned off, and the stored left-click, highlight and right-click
    ''' sizes, shapes and colours are sent. Opacity is set to 1 here. HRESULTs are not checked and
    ''' exceptions are only logged.
    ''' </summary>
    Private Sub InitializeVideoSettings(ByRef iFilter As DirectShowLib.IBaseFilter)
        Try
            Const OFF As Integer = 0
            hr = _videoSettings.put_EnableMouseHighlight(OFF)
            hr = _videoSettings.put_EnableMouseLeftClick(OFF)

            hr = _videoSettings.put_EnableMouseRightClick(OFF)

            'Mouse left click 
            hr = _videoSettings.put_MouseLeftClickSize(MouseLeftClickSize)
            hr = _videoSettings.put_MouseLeftClickBorderWidth(_mouseLeftClickBorderWidth)

            hr = _videoSettings.put_MouseLeftClickShape(CInt(MouseLeftClickShape))

            hr = _videoSettings.put_MouseLeftButtonDownHighlightColor(_mouseLeftButtonDownHighlightColorRed, _mouseLeftButtonDownHighlightColorGreen, _mouseLeftButtonDownHighlightColorBlue)
            hr = _videoSettings.put_MouseLeftClickColor(_MouseLeftClickRed, _MouseLeftClickGreen, _MouseLeftClickBlue)
            hr = _videoSettings.put_MouseLeftButtonDownHighlightShape(CInt(MouseLeftClickShape))

            'For the mouse highlight
            hr = _videoSettings.put_MouseHighlightColor(_MouseHightLightRed, _MouseHightLightGreen, _MouseHightLightBlue)
            hr = _videoSettings.put_MouseHighlightShape(CInt(SetMouseHighlightShape))

            hr = _videoSettings.put_MouseHighlightOpacity(1)
            hr = _videoSettings.put_MouseHighlightSize(_mouseHighlightSize)
            hr = _videoSettings.put_MouseHighlightColor(_MouseHightLightRed, _MouseHightLightGreen, _MouseHightLightBlue)
            'END

            'Mouse right cklick size
            hr = _videoSettings.put_MouseRightClickSize(MouseRightClickSize)
            hr = _videoSettings.put_MouseRightClickBorderWidth(_mouseRightClickBorderWidth)
            hr = _videoSettings.put_MouseRightClickShape(CInt(MouseRightClickShape))
            'END

            hr = _videoSettings.put_MouseRightButtonDownHighlightColor(_mouseRightButtonDownHighlightColorRed, _mouseRightButtonDownHighlightColorGreen, _mouseRightButtonDownHighlightColorBlue)
            hr = _videoSettings.put_MouseRightClickColor(_MouseRightClickRed, _MouseRightClickGreen, _MouseRightClickBlue)
            hr = _videoSettings.put_MouseRightButtonDownHighlightShape(CInt(MouseRightClickShape))

        Catch ex As Exception
            RaiseEvent OnWriteLog("Exception while initializing the video settings " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Measures the overlay text with TextMeasureForm, built from the overlay and the recording region, and
    ''' stores the measured height and width in the shared fields. On an exception, the previous
    ''' overlay's measurements stay in those fields.
    ''' </summary>
    Private Sub InitializeTextOverlay(ByRef textOverlay As tagTextOverlay)
        Try


            Dim tempForm = New TextMeasureForm(textOverlay, _recordingRegion)
            tempForm.inputFont = textOverlay.FontName
            tempForm.inputText = textOverlay.actualString
            tempForm.CreateLogFont()
            textOverlayHeight = tempForm.CalculatedHeight
            textOverlayWidth = tempForm.CalculatedWidth
        Catch ex As Exception

            RaiseEvent OnWriteLog("Exception in InitaializeTextOVerlay" & ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Places an image box inside the recording region, in region-relative coordinates. With
    ''' UseAlignment it snaps to one of the nine ContentAlignment spots, using 0 on any axis where
    ''' the region is not larger than the image. Otherwise Position.Left and Top are percentages of
    ''' the free space. Returns Left and Top, with Right and Bottom one image size further along.
    ''' </summary>
    Private Function GetCalculatedBoxPositions(ByVal height As Integer, ByVal width As Integer, ByVal imageInfoObj As ImageInfo) As Rect
        Dim textOverlayX As Integer
        Dim textOverlayY As Integer

        If imageInfoObj.UseAlignment Then


            Select Case imageInfoObj.ImagePosition
                Case ContentAlignment.BottomCenter
                    'calculate the center 

                    If _recordingRegion.Height < height Then
                        textOverlayY = 0
                    ElseIf _recordingRegion.Height = height Then
                        textOverlayY = 0
                    Else
                        ' Example: a 1080-high region and a 100-high image put the top at 980.
                        textOverlayY = _recordingRegion.Height - height
                    End If
                    If _recordingRegion.Width < width Then
                        textOverlayX = 0
                    ElseIf _recordingRegion.Width = width Then
                        textOverlayX = 0
                    Else
                        ' CInt rounds halves to even, so a 1921-wide region and a 200-wide image
                        ' give 860.5, which becomes 860.
                        textOverlayX = CInt(_recordingRegion.Width / 2 - width / 2)
                    End If


                Case ContentAlignment.BottomLeft
                    If _recordingRegion.Height < height Then
                        textOverlayY = 0
                    ElseIf _recordingRegion.Height = height Then
                        textOverlayY = 0
                    Else
                        textOverlayY = _recordingRegion.Height - height
                    End If
                    ' Left-aligned spots always use x = 0, whatever the widths.
                    textOverlayX = 0
                Case ContentAlignment.BottomRight
                    If _recordingRegion.Height < height Then
                        textOverlayY = 0
                    ElseIf _recordingRegion.Height = height Then
                        textOverlayY = 0
                    Else
                        textOverlayY = _recordingRegion.Height - height
                    End If
                    If _recordingRegion.Width < width Then
                        textOverlayX = 0
                    ElseIf _recordingRegion.Width = width Then
                        textOverlayX = 0
                    Else
                        textOverlayX = _recordingRegion.Width - width
                    End If

                Case ContentAlignment.MiddleCenter
                    If _recordingRegion.Height < height Then
                        textOverlayY = 0
                    ElseIf _recordingRegion.Height = height Then
                        textOverlayY = 0
                    Else
                        ' Example: a 1080-high region and a 100-high image give 540 - 50 = 490.
                        textOverlayY = CInt(_recordingRegion.Height / 2 - height / 2)
                    End If
                    If _recordingRegion.Width < width Then
                        textOverlayX = 0
                    ElseIf _recordingRegion.Width = width Then
                        textOverlayX = 0
                    Else
                        textOverlayX = CInt(_recordingRegion.Width / 2 - width / 2)
                    End If


                Case ContentAlignment.MiddleRight
                    If _recordingRegion.Height < height Then
                        textOverlayY = 0
                    ElseIf _recordingRegion.Height = height Then
                        textOverlayY = 0
                    Else
                        textOverlayY = CInt(_recordingRegion.Height / 2 - height / 2)
                    End If
                    If _recordingRegion.Width < width Then
                        textOverlayX = 0
                    ElseIf _recordingRegion.Width = width Then
                        textOverlayX = 0
                    Else
                        textOverlayX = _recordingRegion.Width - width
                    End If

                Case ContentAlignment.MiddleLeft

                    textOverlayX = 0

                    If _recordingRegion.Height < height Then
                        textOverlayY = 0
                    ElseIf _recordingRegion.Height = height Then
                        textOverlayY = 0
                    Else
                        textOverlayY = CInt(_recordingRegion.Height / 2 - height / 2)
                    End If
                Case ContentAlignment.TopCenter
                    textOverlayY = 0
                    If _recordingRegion.Width < width Then
                        textOverlayX = 0
                    ElseIf _recordingRegion.Width = width Then
                        textOverlayX = 0
                    Else
                        textOverlayX = CInt(_recordingRegion.Width / 2 - width / 2)
                    End If

                ' Top-left needs no size check, since the origin always fits.
                Case ContentAlignment.TopLeft
                    textOverlayY = 0
                    textOverlayX = 0
                Case ContentAlignment.TopRight
                    textOverlayY = 0
                    If _recordingRegion.Width < width Then
                        textOverlayX = 0
                    ElseIf _recordingRegion.Width = width Then
                        textOverlayX = 0
                    Else
                        textOverlayX = _recordingRegion.Width - width
                    End If

            End Select

        Else

            ' Example for a 1920-wide region and a 200-wide image. Left 50 first gives 960, and
            ' 960 + 200 fits, so x becomes 50% of the 1720 free pixels, which is 860. Left 100
            ' gives 1920, which overflows, so x becomes 1720. Both routes keep the image inside.
            textOverlayX = CInt(_recordingRegion.Width * imageInfoObj.Position.Left / 100)
            textOverlayY = CInt(_recordingRegion.Height * imageInfoObj.Position.Top / 100)

            If textOverlayX + imageInfoObj.Width > _recordingRegion.Width Then
                textOverlayX = _recordingRegion.Width - imageInfoObj.Width
            Else
                Dim temp As Integer = _recordingRegion.Width - imageInfoObj.Width
                textOverlayX = CInt(temp * imageInfoObj.Position.Left / 100)
            End If

            If textOverlayY + imageInfoObj.Height > _recordingRegion.Height Then
                textOverlayY = _recordingRegion.Height - imageInfoObj.Height
            Else
                Dim temp As Integer = _recordingRegion.Height - imageInfoObj.Height
                textOverlayY = CInt(temp * imageInfoObj.Position.Top / 100)
            End If
            'if the recording region is smaller than or equal to the overlay, place it at the origin
            If _recordingRegion.Width < width Then
                ' Overrides the results above when the image is as large as the region, or larger,
                ' on that axis.
                textOverlayX = 0
            ElseIf _recordingRegion.Width = width Then
                textOverlayX = 0
            End If
            If _recordingRegion.Height < height Then
                textOverlayY = 0
            ElseIf _recordingRegion.Height = height Then
                textOverlayY = 0
            End If

        End If
        Return New Rect() With {.Left = textOverlayX, .Top = textOverlayY, .Right = width + textOverlayX, .Bottom = height + textOverlayY}
    End Function


    ''' <summary>
    ''' Turns an overlay's stored position into pixel coordinates inside the recording region and
    ''' fills the ByRef outputs. It measures the text, converts percentages, and snaps to a
    ''' ContentAlignment when the overlay uses button positions. It then clamps the box to fit and
    ''' sets right and bottom. Without button positions it recomputes the origin against the free
    ''' space, the same way image overlays are placed. Exceptions are logged and may leave the
    ''' outputs part-way updated.
    ''' </summary>
    Private Sub GetCalculatedBottomRightCoordinates(ByRef textPositionX As Integer, ByRef textPositionY As Integer, ByRef right As Integer, ByRef bottom As Integer, ByVal textOverlay As tagTextOverlay, ByVal IsDateTimeOverlay As Boolean)
        Try

            ' Must run first, because it fills textOverlayWidth and textOverlayHeight, which every
            ' step below reads.
            InitializeTextOverlay(textOverlay)
            Dim preTextPositionX As Integer = textPositionX
            Dim preTextPositionY As Integer = textPositionY

            ' Positions arrive as percentages; 25 on a 1280-wide region becomes 320.
            textPositionX = CInt(_recordingRegion.Width * textPositionX / 100)
            textPositionY = CInt(_recordingRegion.Height * textPositionY / 100)
            ' The region's Right and Bottom include its X and Y offset, so for the date/time
            ' overlay these remain screen-based limits unless the text overflows.
            right = _recordingRegion.Right
            bottom = _recordingRegion.Bottom

            ' Snapped positions may sit on the far edge, such as X equal to the width for
            ' BottomRight, and the clamping below pulls them back. Example: with a 1280 by 720
            ' region and 200 by 40 text, BottomRight gives 1280 and 720, then 1080 and 680.
            If textOverlay.IsButtonPressedPositionUsed Then

                If textOverlay.ButtonPressedPosition = ContentAlignment.BottomLeft Then

                    textPositionY = _recordingRegion.Height
                    textPositionX = 0

                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.BottomRight Then


                    textPositionY = _recordingRegion.Height

                    textPositionX = _recordingRegion.Width


                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.BottomCenter Then

                    textPositionY = _recordingRegion.Height
                    ' Centring uses the measured text width: 1280 / 2 - 200 / 2 = 540.
                    textPositionX = CInt(_recordingRegion.Width / 2 - textOverlayWidth / 2)

                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.TopCenter Then

                    textPositionY = 0

                    textPositionX = CInt(_recordingRegion.Width / 2 - textOverlayWidth / 2)
                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.TopLeft Then

                    textPositionY = 0
                    textPositionX = 0

                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.TopRight Then

                    textPositionY = 0
                    textPositionX = _recordingRegion.Width

                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.MiddleCenter Then

                    textPositionY = CInt(_recordingRegion.Height / 2 - textOverlayHeight / 2)
                    textPositionX = CInt(_recordingRegion.Width / 2 - textOverlayWidth / 2)

                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.MiddleLeft Then

                    textPositionX = 0

                    textPositionY = CInt(_recordingRegion.Height / 2 - textOverlayHeight / 2)

                ElseIf textOverlay.ButtonPressedPosition = ContentAlignment.MiddleRight Then

                    textPositionX = _recordingRegion.Width
                    textPositionY = CInt(_recordingRegion.Height / 2 - textOverlayHeight / 2)
                End If

            End If
            'check for the width  is okay..if not change it to overlay width

            If textOverlayWidth > _recordingRegion.Width Then
                ' Text wider than the region goes to the left edge. Text that merely overflows is
                ' shifted left until its right edge meets the region's.
                textPositionX = 0
            ElseIf textOverlayWidth + textPositionX > _recordingRegion.Width Then
                textPositionX = _recordingRegion.Width - textOverlayWidth
            End If
            If textOverlayHeight > _recordingRegion.Height Then
                textPositionY = 0
            ElseIf textOverlayHeight + textPositionY > _recordingRegion.Height Then
                textPositionY = _recordingRegion.Height - textOverlayHeight
            End If
            If Not IsDateTimeOverlay Then
                'FOR TEXT OVERLAYS fix the right and bottom 
                right = (textPositionX + textOverlayWidth)
                ' For text overlays, right and bottom become the far edges of the text box; in the
                ' BottomRight example these are 1280 and 720.
                If right > _recordingRegion.Width Then

                    ' When the box would pass the region's width, right becomes the width left
                    ' over after the origin instead of an edge coordinate.
                    right = _recordingRegion.Width - textPositionX
                End If
                bottom = textPositionY + textOverlayHeight

                If bottom > _recordingRegion.Height Then

                    bottom = _recordingRegion.Height - textPositionY
                End If

            Else
                ' For the date/time overlay, right and bottom keep the region's Right and Bottom
                ' unless the text overflows.
                If textPositionX + textOverlayWidth > _recordingRegion.Width Then

                    right = _recordingRegion.Width - textPositionX
                End If
                If textPositionY + textOverlayHeight > _recordingRegion.Height Then

                    bottom = _recordingRegion.Height - textPositionY
                End If
            End If

            If Not textOverlay.IsButtonPressedPositionUsed Then

                ' Example: a 1280 by 720 region, 200 by 40 text, Left 25 and Top 50. x starts at
                ' 320 and fits, so it becomes 25% of 1080, which is 270. y starts at 360 and fits,
                ' so it becomes 50% of 680, which is 340. Right is then 470 and bottom 380.
                Dim xCord As Integer = CInt(_recordingRegion.Width * textOverlay.rcTextPosition.Left / 100)
                Dim yCord As Integer = CInt(_recordingRegion.Height * textOverlay.rcTextPosition.Top / 100)
                If xCord + textOverlayWidth > _recordingRegion.Width Then

                    xCord = _recordingRegion.Width - textOverlayWidth
                Else
                    Dim temp As Integer = _recordingRegion.Width - textOverlayWidth
                    xCord = CInt(temp * textOverlay.rcTextPosition.Left / 100)
                End If
                If yCord + textOverlayHeight > _recordingRegion.Height Then

                    yCord = _recordingRegion.Height - textOverlayHeight
                Else
                    Dim temp As Integer = _recordingRegion.Height - textOverlayHeight
                    yCord = CInt(temp * textOverlay.rcTextPosition.Top / 100)
                End If
                If _recordingRegion.Width < textOverlayWidth Then
                    xCord = 0
                ElseIf _recordingRegion.Width = textOverlayWidth Then
                    xCord = 0
                End If
                If _recordingRegion.Height < textOverlayHeight Then
                    yCord = 0
                ElseIf _recordingRegion.Height = textOverlayHeight Then
                    yCord = 0
                End If

                ' These values replace all earlier results, including right and bottom for the
                ' date/time overlay.
                textPositionY = yCord
                bottom = yCord + textOverlayHeight
                right = xCord + textOverlayWidth
                textPositionX = xCord
            End If
        Catch ex As Exception
            RaiseEvent OnWriteLog("Exceptions in the Calculation of bottom XY" & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Re-raises the first device's sample callback through this class's AudioSampleReceived with
    ''' the same arguments.
    ''' </summary>
    Private Sub captureSampleCB_AudioSampleReceived(ByVal streamIndex As Integer, ByVal bufferPtr As System.IntPtr, ByVal bufferLength As Integer) Handles captureSampleCB.AudioSampleReceived
        RaiseEvent AudioSampleReceived(streamIndex, bufferPtr, bufferLength)
    End Sub

    ''' <summary>
    ''' Same forwarding for the second device's callback object.
    ''' </summary>
    Private Sub captureSampleCB1_AudioSampleReceived(ByVal forDevice As Integer, ByVal bufferPtr As System.IntPtr, ByVal bufferLength As Integer) Handles captureSampleCB1.AudioSampleReceived
        RaiseEvent AudioSampleReceived(forDevice, bufferPtr, bufferLength)
    End Sub

    ''' <summary>
    ''' Creates the list on first use, then appends; duplicate names are kept.
    ''' </summary>
    Protected Sub AddOutputFileToList(ByVal fileToAdd As String)
        If _outputFileList Is Nothing Then
            _outputFileList = New List(Of String)()
        End If

        _outputFileList.Add(fileToAdd)
    End Sub


    ''' <summary>
    ''' Disposes of resources
    ''' </summary>
    Private Sub CleanUpGraph()
        ' Releases every graph object this class holds, after stopping the graph with any error
        ' ignored. The capture builder and both capture filters are released in a loop until their
        ' wrapper count reaches 0; the other objects are released once. The audio device list is
        ' emptied and dropped, and the sample grabbers are released and removed. Fields are set to
        ' Nothing so later calls see no graph.
        Try

            If _mediaControlObj IsNot Nothing Then
                _mediaControlObj.Stop()
            End If
        Catch ex As Exception

        End Try

        If _captureGraphBuilder IsNot Nothing Then
            Do
                ' ReleaseComObject returns the remaining count, so the loop ends at 0, after which
                ' the wrapper cannot be used through any other reference.
                hr = Marshal.ReleaseComObject(_captureGraphBuilder)
            Loop While hr > 0

            _captureGraphBuilder = Nothing
        End If

        If _audioCaptureFilter IsNot Nothing Then
            Do
                hr = Marshal.ReleaseComObject(_audioCaptureFilter)
            Loop While hr > 0

            _audioCaptureFilter = Nothing

        End If

        If _audioCaptureDevices IsNot Nothing Then
            ' Clear acts on the list object the caller passed to AudioDevice, so that list is
            ' emptied as well.
            _audioCaptureDevices.Clear()
            _audioCaptureDevices.TrimExcess()
            _audioCaptureDevices = Nothing
        End If

        If _videoCaptureFilter IsNot Nothing Then
            Do
                hr = Marshal.ReleaseComObject(_videoCaptureFilter)
            Loop While hr > 0

            _videoCaptureFilter = Nothing
        End If

        If _audioVideoMuxer IsNot Nothing Then
            hr = Marshal.ReleaseComObject(_audioVideoMuxer)
            _audioVideoMuxer = Nothing
        End If
        If _mediaControlObj IsNot Nothing Then
            hr = Marshal.ReleaseComObject(_mediaControlObj)
            _mediaControlObj = Nothing
        End If

        If _videoSettings IsNot Nothing Then
            hr = Marshal.ReleaseComObject(_videoSettings)
            _videoSettings = Nothing
        End If

        ' Grabbers exist only on the Windows 2000 path with peak detection. The list object is
        ' kept but emptied.
        If _sampleGrabberObj IsNot Nothing Then
            For i As Integer = 0 To _sampleGrabberObj.Count - 1
                hr = Marshal.ReleaseComObject(_sampleGrabberObj(i))
            Next

            _sampleGrabberObj.Clear()

        End If
        ' The graph is released last, after the filters and interfaces taken from it.
        If _graphBuilder IsNot Nothing Then
            hr = Marshal.ReleaseComObject(_graphBuilder)
            _graphBuilder = Nothing

        End If

    End Sub

    ''' <summary>
    ''' VB lets only the declaring class raise an event, so derived classes log through this method.
    ''' </summary>
    Protected Sub WriteLog(ByVal logData As String)
        RaiseEvent OnWriteLog(logData)
    End Sub

    ''' <summary>
    ''' Changes layered-window capture on the live filter. On failure it logs a lookup message
    ''' together with the HRESULT.
    ''' </summary>
    Public Sub EnableDisableCaptureLayeredWindows(ByVal state As Byte)
        Dim result As Integer
        Dim graphSettings As IDSScreenCaptureSettings = Nothing

        graphSettings = DirectCast(Me._videoCaptureFilter, IDSScreenCaptureSettings)
        result = graphSettings.put_CaptureLayeredWindows(state)

        If result < 0 Then
            WriteLog(CryptoUtilities.Protector.DecryptLookupString(13762) & result.ToString())
        End If

        graphSettings = Nothing
    End Sub


    Public Event OnGraphBuild()
    ''' <summary>
    ''' Carries the path returned by GetOutputFilename when the graph starts running.
    ''' </summary>
    Public Event OnRecordingStarted(ByVal fileName As String)
    Public Event OnRecordingPaused()
    ''' <summary>
    ''' StopRecording raises this with the output file list and a status that is always True.
    ''' </summary>
    Public Event OnRecordingStopped(ByVal fileNameList As List(Of String), ByVal status As Boolean)
    Public Event OnRecordingResumed()

    Public Event OnAudioPeak(ByVal value As Integer)
    Public Event OnRenderingStopped()
    ''' <summary>
    ''' Carries the graph's IMediaEventEx as Object, so the window receiving WM_GRAPHNOTIFY can read
    ''' the queued events.
    ''' </summary>
    Public Event OnRenderingStarted(ByVal mediaEventExObj As Object)
    Public Event OnRenderingPaused()
    Public Event OnRenderingResumed()


    Public Event OnError()
    ''' <summary>
    ''' Every log line in this class goes through this event, so nothing is recorded unless a
    ''' handler is attached.
    ''' </summary>
    Public Event OnWriteLog(ByVal logData As String)
    ''' <summary>
    ''' CancelRecording raises this in place of OnRecordingStopped.
    ''' </summary>
    Public Event OnCancel()
    ''' <summary>
    ''' Raised from the sample grabber callbacks on the Windows 2000 audio path, carrying the
    ''' callback's device number and buffer.
    ''' </summary>
    Public Event AudioSampleReceived(ByVal forDevice As Integer, ByVal bufferPtr As IntPtr, ByVal bufferLength As Integer)
    ''' <summary>
    ''' StopRecording raises this whenever peak detection was on, whether or not any samples
    ''' arrived.
    ''' </summary>
    Public Event NoAudioSampleReceived()

    ''' <summary>
    ''' objMVMotionDetection_MVFilterMessage raises these for motion start and end messages.
    ''' </summary>
    Public Event ScreenMonitoringStarted()
    Public Event ScreenMonitoringStopped()
End Class
End Namespace
