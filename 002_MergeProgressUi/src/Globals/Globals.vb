Imports j36cKVotx2DukOe8tUG

Namespace Globals
''' <summary>
''' What the whole program shares: its title, how it was started, the language, and the settings
''' that the recorder reads (objSettingsStructure), which start at the defaults set below.
''' Overlay boxes and texts are DSRecorder's Rect and tagTextOverlay.
''' </summary>
Public Module Globals
    Public ReadOnly AppTitle As String = Application.ProductName

    ''' <summary>
    ''' The edition with the effect settings (cursor, mouse effects, overlays, time lapse).
    ''' </summary>
    Public IS_TELVOZO As Boolean = True

    ''' <summary>
    ''' Started with a command line, or without a window: no message is shown then.
    ''' </summary>
    Public appReceivedCmdLineParameters As Boolean
    Public appInHiddenMode As Boolean

    Public Enum Language
        English
    End Enum

    Public selectedLanguage As Language = Language.English

    ''' <summary>
    ''' Flags are 1 for on and 0 for off where they are Integer.
    ''' </summary>
    Public Structure RecordingSettings
        Public RecordAudio As Integer
        Public RecordVideo As Integer
        Public IsSpeakerSelected As Integer
        Public IsMicroPhoneSelected As Integer
        Public CaptureMouseCursor As Integer
        Public CaptureTranslucentWindow As Integer
        Public IsTimeLapse As Integer
        ''' <summary>
        ''' Time lapse takes TimeLapseValue frames every TimeLapseSeconds seconds.
        ''' </summary>
        Public TimeLapseSeconds As Integer
        Public TimeLapseValue As Integer
        Public TimeLapsePlaybackFps As Integer
        Public BoostScreenRecordingPerformance As Boolean
        Public IsAdvancedOptionsSelected As Boolean
        Public IsMotionDetectionEnabled As Boolean
        Public AudioDeviceName As String
        Public SpeakerName As String
        Public SpeakerGUID As String
        Public MicroPhoneName As String
        Public MicrophoneGUID As String
    End Structure

    Public Structure AnnotationStamp
        Public IsToShowTextOverlay As Boolean
        Public IsToShowEllapseTimeOverlay As Boolean
        Public IsToShowDateTimeOverlay As Boolean
        Public tag_TextOverlayList As List(Of DSRecorder.tagTextOverlay)
        Public DateTimeOverlay As DSRecorder.tagTextOverlay
        ''' <summary>
        ''' A DSRecorder.DateTimeFormat value.
        ''' </summary>
        Public DateTimeFormatNumber As Integer
    End Structure

    Public Structure CustomMouseCursor
        Public DisplayCustomCursor As Integer
        ''' <summary>
        ''' Which of the built-in cursors, 0 to 5.
        ''' </summary>
        Public SelectedCustomCursor As Integer
        Public DisplyCursorFromFile As Integer
        Public FilePathForCursor As String
    End Structure

    Public Structure MouseEffects
        Public EnableHighlightMouseMovements As Integer
        Public MouseMovementColor As Color
        Public MouseMovementShapeSize As Integer
        Public MouseMovementShape As DSRecorder.MOUSEEFFECTSHAPE
        Public MouseHighlightTransparency As Byte
        Public EnableHighlightLeftMouseClick As Integer
        Public LeftMouseColor As Color
        Public LeftMouseShapeSize As Integer
        Public EnableHighlightRightMouseClick As Integer
        Public RightMouseColor As Color
        Public RightMouseShapeSize As Integer
    End Structure

    Public Structure EffectSettings
        Public ImageOverlaySettings As ImageOverlaySettings
        Public objAnnotationStamp As AnnotationStamp
        Public objCustomMouseCursor As CustomMouseCursor
        Public objMouseEffects As MouseEffects
    End Structure

    ''' <summary>
    ''' Profile names are those of the profile lists (ProfileManager.ProfileExtractor);
    ''' DefaultWMVProfile is an index into the WMV list.
    ''' </summary>
    Public Structure FormatSettings
        Public DefaultRecFormat As String
        Public DefaultWMVProfile As Integer
        Public SelectedWMVProfile As String
        Public SelectedAVIProfile As String
        Public SelectedMPEG4Profile As String
        Public SelectedWebmProfile As String
    End Structure

    Public Structure FileSaveSettings
        Public WorkingFolder As String
    End Structure

    Public Structure GeneralSettings
        ''' <summary>
        ''' 1: the recording is cut into time segments, and the recorder names the files.
        ''' </summary>
        Public ApplyTimeSegment As Integer
        ''' <summary>
        ''' With time segments on, the cut keeps this many minutes at the end of each recording.
        ''' </summary>
        Public TrimMinutes As Double
    End Structure

    Public Structure SettingsStructure
        Public objRecordingSettings As RecordingSettings
        Public objEffectSettings As EffectSettings
        Public objFormatSettings As FormatSettings
        Public objFileSaveSettings As FileSaveSettings
        Public objGeneralSettings As GeneralSettings
    End Structure

    Public objSettingsStructure As SettingsStructure

    ''' <summary>
    ''' The defaults: screen and microphone, the mouse cursor captured, no effects switched on,
    ''' the medium WMV profile, and a working folder under My Documents.
    ''' </summary>
    Sub New()
        With objSettingsStructure.objRecordingSettings
            .RecordVideo = 1
            .RecordAudio = 1
            .IsMicroPhoneSelected = 1
            .CaptureMouseCursor = 1
            .TimeLapseSeconds = 1
            .TimeLapseValue = 1
            .AudioDeviceName = String.Empty
            .SpeakerName = String.Empty
            .SpeakerGUID = String.Empty
            .MicroPhoneName = String.Empty
            .MicrophoneGUID = String.Empty
        End With
        With objSettingsStructure.objEffectSettings
            .ImageOverlaySettings = New ImageOverlaySettings()
            .objAnnotationStamp.tag_TextOverlayList = New List(Of DSRecorder.tagTextOverlay)
            .objAnnotationStamp.DateTimeFormatNumber = DSRecorder.DateTimeFormat.DATE_AND_TIME
            .objCustomMouseCursor.FilePathForCursor = String.Empty
            .objMouseEffects.MouseMovementColor = Color.Yellow
            .objMouseEffects.LeftMouseColor = Color.Red
            .objMouseEffects.RightMouseColor = Color.Blue
            .objMouseEffects.MouseMovementShapeSize = 40
            .objMouseEffects.LeftMouseShapeSize = 30
            .objMouseEffects.RightMouseShapeSize = 30
            .objMouseEffects.MouseHighlightTransparency = 128
        End With
        With objSettingsStructure.objFormatSettings
            ' The WMV format, under the name that SetVideoFormat compares with.
            .DefaultRecFormat = ResourceLookup.GDDczct0Cl(2144)
            .DefaultWMVProfile = 1
            .SelectedWMVProfile = "Screen - medium quality"
            .SelectedAVIProfile = "AVI - standard"
            .SelectedMPEG4Profile = "MP4 - standard"
            .SelectedWebmProfile = "WebM - standard"
        End With
        objSettingsStructure.objGeneralSettings.TrimMinutes = 5
        objSettingsStructure.objFileSaveSettings.WorkingFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), AppTitle)
    End Sub
End Module
End Namespace
