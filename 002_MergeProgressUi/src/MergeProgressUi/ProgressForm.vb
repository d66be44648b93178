' Shows a progress dialog that runs one of two long jobs on a background thread: cutting a list of
' recorded clips with ffmpeg into one output file, or recovering cached files through
' RecoverFiles. The constructor that was used fixes which job runs, and Form_Load starts it after
' capturing the form's SynchronizationContext. The cut worker reports percentages through Invoke.
' It finishes by sending a callback to that context, which raises Completed or Failed and sets
' DialogResult. The recovery worker finishes through DialogResult alone and passes file lists on
' through RecoveredFilesReady. Cancel and user closes both go through CancelOperation, which asks
' for confirmation and stops the work; m_userComplete records when the form may close without
' asking.
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports FFMPEGWrapper
Imports Globals
Imports Microsoft.Win32
Imports MessageHandler
Imports MessageHandler.modMessages
Imports ProfileManager
Imports RecordingManager
Imports UtilityClasses.MessageBoxExLib

Namespace MergeProgressUi
    Partial Friend Class ProgressForm

        ' Properties
        Public Structure CutJob
            ''' <summary>
            ''' InputFiles and ClipDurations are read by the same index in ConstructArgs, so
            ''' ClipDurations needs at least as many entries as InputFiles; each duration is in
            ''' seconds.
            ''' </summary>
            Public InputFiles As List(Of String)
            Public ClipDurations As List(Of Double)
            Public ClipSettings As ClipOptions
            ''' <summary>
            ''' Format picks both the output extension and which one of the four profiles below
            ''' GetCorrectFormat reads; the other three profiles are ignored.
            ''' </summary>
            Public Format As Formats
            Public WmvProfile As WMV
            Public AviProfile As AVI
            Public MpegProfile As MPEG
            Public WebmProfile As WEBM
            ''' <summary>
            ''' TrimEnabled makes each clip keep only its last TrimMinutes minutes; TrimMinutes is
            ''' read only when it is True.
            ''' </summary>
            Public TrimEnabled As Boolean
            Public TrimMinutes As Double
            Public Label As String
        End Structure

        ''' <summary>
        ''' Carries the inputs of a recovery run; Recovering copies the three fields unchanged onto
        ''' a new RecoverFiles.
        ''' </summary>
        Public Structure RecoveryRequest

            Public FilesToRecover As List(Of String)
            Public PrxFiles As List(Of String)
            Public WorkingFolder As String

        End Structure

        ''' <summary>
        ''' Signatures of the form's public events; RecoveredFilesHandler receives the list passed
        ''' on from RecoverFiles.
        ''' </summary>
        Public Delegate Sub CutStartingHandler()
        Public Delegate Sub RecoveredFilesHandler(listOfRecoveredFiles As List(Of String))
        Public Delegate Sub CompletedHandler()
        Public Delegate Sub CancelledHandler()
        Public Delegate Sub FailedHandler()

    #Region "Contructors"

        ''' <summary>
        ''' Only stores the job and creates the ffmpeg helper; the work itself starts in Form_Load.
        ''' </summary>
        Public Sub New(args As CutJob)

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

            Me.Text = GetText(Messages.msgWaitMergingFileCaption, "", "", "", "", "")
            Me.lblWaitMessage.Text = GetText(Messages.msgWaitMergingFileMessage, "", "", "", "", "")
            Me.FitWaitMessage()
            Me.btnCancel.Text = GetText(Messages.msgTxtBtnCancel, "", "", "", "", "")
            ' Blocks style is used because the cut reports real percentages through
            ' UpdatePercentageProgress.
            Me.pgbrMerging.Style = ProgressBarStyle.Blocks

            Me.TransferArgs = args

            Me.m_FFMPEGWrapper = New FfmpegHelper
        End Sub

        ''' <summary>
        ''' Widens the wait label to fit its text but caps it so the right margin equals the left
        ''' one: with a form 400 wide and the label at X 12, any width of 376 or more is fixed at
        ''' 376 with AutoSize off, so the text wraps instead.
        ''' </summary>
        Private Sub FitWaitMessage()
            GlobalIO.WriteLog(ResourceLookup.GDDczct0Cl(550))
            ' A zero width is taken as a label not yet laid out, and it is left alone.
            If Me.lblWaitMessage.Width = 0 Then
                Exit Sub
            End If

            Me.lblWaitMessage.AutoSize = True
            Dim maxWidth As Integer = Me.Width - Me.lblWaitMessage.Location.X - Me.lblWaitMessage.Location.X
            If Me.lblWaitMessage.Width >= maxWidth Then
                Me.lblWaitMessage.AutoSize = False
                Me.lblWaitMessage.Width = Me.Width - Me.lblWaitMessage.Location.X - Me.lblWaitMessage.Location.X
            Else
                Me.lblWaitMessage.AutoSize = True
            End If
        End Sub

        ''' <summary>
        ''' The ReadOnly _recoveryMode flag set here is what makes Form_Load, CancelOperation and
        ''' RecoveryStop take the recovery path.
        ''' </summary>
        Public Sub New(args As RecoveryRequest)

            ' This call is required by the designer.

            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

            Me.Text = GetText(Messages.msgCaptionRecovery, "", "", "", "", "")
            Me.lblWaitMessage.Text = GetText(Messages.msgWaitRecoveringFileMessage, "", "", "", "", "")
            Me.FitWaitMessage()
            Me.btnCancel.Text = GetText(Messages.msgTxtBtnCancel, "", "", "", "", "")

            ' Recovery gives no percentages, so the label is hidden and the bar only shows
            ' activity.
            Me.lblPercentCompleted.Visible = False
            If Environment.OSVersion.Version.Major > 4 Then
                If Environment.OSVersion.Version.Major >= 5 And Environment.OSVersion.Version.Minor >= 0 Then
                    ' Marquee animates by itself, without any value updates from the worker.
                    Me.pgbrMerging.Style = ProgressBarStyle.Marquee
                Else
                    Me.pgbrMerging.Style = ProgressBarStyle.Blocks
                    ' _tmrUpdateProgressbar is declared WithEvents, so assigning it here connects
                    ' tmrUpdateProgressbar_Tick.
                    Me._tmrUpdateProgressbar = New System.Windows.Forms.Timer()
                    Me._tmrUpdateProgressbar.Interval = 100
                End If
            End If
            Me.TransferRecoverArgs = args
            Me._recoveryMode = True
            ' Starts empty so RecoveredFiles returns a list, not Nothing, before RecoverFiles
            ' exists.
            Me.m_listOfRecoveredFiles = New List(Of String)
            Me.m_FFMPEGWrapper = New FfmpegHelper
        End Sub

    #End Region

        ''' <summary>
        ''' The line is drawn after the base background so it sits on top of it; the check runs on
        ''' every repaint.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            If ShouldDrawTopBorder() Then
                DrawTopBorder(e, 1, 1)
            End If
        End Sub

        Private Function ShouldDrawTopBorder() As Boolean
            Return RegistryValueContains(ResourceLookup.GDDczct0Cl(256))
        End Function

        ''' <summary>
        ''' Opens a subkey of HKEY_LOCAL_MACHINE, calls a method on it by name through late binding
        ''' with one argument, closes the key and tests whether the returned string contains the
        ''' given text.
        ''' </summary>
        Private Function RegistryValueContains(text As String) As Boolean
            Dim value As String
            Dim key As Object = Registry.LocalMachine.OpenSubKey(ResourceLookup.GDDczct0Cl(280))
            ' Without the key (no such registry key on this system) no line is drawn.
            If key Is Nothing Then Return False
            value = CStr(CallByName(key, ResourceLookup.GDDczct0Cl(372), CallType.Method, ResourceLookup.GDDczct0Cl(392)))
            key.Close()
            Return value.Contains(text)
        End Function

        Private Sub DrawTopBorder(e As PaintEventArgs, Optional penWidth As Integer = 1, Optional offset As Integer = 1)
            Dim linePen As New Pen(Color.Black)
            linePen.Width = penWidth
            ' Draws from (offset, offset) to the right edge of the client area; the pen is
            ' released right away because each paint creates a new one.
            e.Graphics.DrawLine(linePen, offset, offset, ClientSize.Width, offset)
            linePen.Dispose()
        End Sub

        ''' <summary>
        ''' Runs when the dialog is loaded; the mode fixed by the constructor decides which worker
        ''' starts.
        ''' </summary>
        Private Sub Form_Load(sender As Object, e As EventArgs) Handles Me.Load
            GlobalIO.WriteLog("BINGO")
            Beep()

            If (Me._recoveryMode) Then
                Me.RecoverStart()
            Else
                Me.MergeStart()
            End If
        End Sub

    #Region "threadin trial"
        Private Sub RecoverStart()

            ' The context is captured here, on the form's thread, so the worker can hand its end
            ' back with Send; on a thread without a context this would be Nothing.
            Me._uiContext = SynchronizationContext.Current
            Dim processStarThread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf Recover))
            processStarThread.Priority = System.Threading.ThreadPriority.Normal
            ' A background thread does not keep the process alive if the application exits while
            ' recovery is still running.
            processStarThread.IsBackground = True
            processStarThread.Start()
        End Sub

        Private Sub Recover()
            GlobalIO.WriteLog("RecoveringProcess")
            ' Runs on the worker thread; a negative result means failure and anything else means
            ' success.
            Dim result As Integer = Recovering()
            ' The end runs on the form's thread, which may have closed the form by then.
            Me._uiContext.Send(
                Sub(state)
                    Me.m_userComplete = True

                    ' On failure the recovery is stopped and disposed before the message is shown,
                    ' and Abort then closes the dialog.
                    If result < 0 Then
                        'error
                        GlobalIO.WriteLog("RecoveringProcess: " & result)
                        RecoveryStop()
                        ShowMessage(GetText(Messages.msgErrorOcurredDuringMergeProcessMessage, "", "", "", "", ""),
                                    Globals.Globals.AppTitle,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information,
                                    MessageBoxDefaultButton.Button1)
                        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                    Else
                        ' With KeepOpen set, a successful run leaves DialogResult untouched so the
                        ' form stays open; m_userComplete is already True, so a later user close
                        ' skips the cancel prompt.
                        If Me.KeepOpen Then
                            Exit Sub
                        End If
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK

                    End If
                End Sub, Nothing)
        End Sub

        ''' <summary>
        ''' Builds the recovery graph and then starts it, returning the first negative result; when
        ''' both steps succeed it reaches the end without Return and yields the Integer default 0.
        ''' </summary>
        Private Function Recovering() As Integer

            Dim result As Integer = 0
            'first we need to populate the internal list who keeps track of which files needs recovery that are inside the cache directory.
            'then we need to parse these files and see which ones are than the specified criteria
            '(FrameRate,samperate,etc,etc,or simple bc their timestamp) and add it to the list so the
            GlobalIO.WriteLog("PrepRecovery")
            Me._recovery = New RecoverFiles()
            Me._recovery.FilesToRecover = Me.TransferRecoverArgs.FilesToRecover
            Me._recovery.ListOfPRXFiles = Me.TransferRecoverArgs.PrxFiles
            Me._recovery.SetWorkingFolder = Me.TransferRecoverArgs.WorkingFolder

            GlobalIO.WriteLog("pre build graph rec")
            result = Me._recovery.BuildRecoveryGraph()

            If result < 0 Then
                Return result
            End If

            GlobalIO.WriteLog("pre start  rec")
            ' StartRecovery is reached only after the graph builds, because a negative result
            ' returns straight away.
            result = Me._recovery.StartRecovery()

            If result < 0 Then
                Return result
            End If
        End Function

        ''' <summary>
        ''' Stops a running recovery and always releases it: the Finally block disposes and clears
        ''' _recovery even if StopRecovery throws, so RecoveredFiles afterwards returns the last
        ''' list it copied.
        ''' </summary>
        Private Sub RecoveryStop()
            Try

                If (Me._recoveryMode AndAlso Not IsNothing(Me._recovery)) Then
                    Me._recovery.StopRecovery()
                End If
            Finally

                If (Not IsNothing(Me._recovery)) Then
                    GlobalIO.WriteLog("Disposing Recovery")
                    Me._recovery.Dispose()
                    Me._recovery = Nothing
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Shows a message box owned by the form; if showing it throws, the error is logged and
        ''' None is returned, which no caller treats as Yes.
        ''' </summary>
        Private Function ShowMessage(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon,
                                     Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
            Dim result As DialogResult
            Try
                If Not IsNothing(defaultButton) Then
                    result = MessageBoxExWrapper.Show(Me, text, caption, buttons, icon, defaultButton)
                Else
                    result = MessageBoxExWrapper.Show(Me, text, caption, buttons, icon)
                End If
            Catch ex As Exception
                GlobalIO.WriteLog(ex.ToString())
                result = System.Windows.Forms.DialogResult.None
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Same pattern as RecoverStart: the context must be captured on the form's thread before
        ''' the worker starts.
        ''' </summary>
        Private Sub MergeStart()

            Me._uiContext = SynchronizationContext.Current
            Dim processStarThread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf Merge))
            processStarThread.Priority = System.Threading.ThreadPriority.Normal
            processStarThread.IsBackground = True
            processStarThread.Start()
        End Sub

        Private Sub Merge()
            GlobalIO.WriteLog("MergeProcess")

            'i have to check if the parameters on the struct are empty
            'ths reason why it could be that you are calling the display from a new window.
            'open the old exist and then you want to display (in offline mode) but since you 
            'open a new fresh new window without assigment any values (they are empty) if you try to add them
            'you are actually going to extend the previous values of the text.
            ' my workaround was to add the last if (Me.OutputFileName = string.empty) bc this is my
            ' only way to check if you (the class) already populate the both attributes up
            If (Me.OutputFolder = String.Empty) Then
                ' The paths built later add the backslash themselves, so it is trimmed here to
                ' avoid a doubled separator.
                Me.OutputFolder = System.IO.Path.GetTempPath.TrimEnd("\"c)
            End If

            ' A name is picked only while the property is empty, so later runs on the same form
            ' write to the same file.
            If (Me.OutputFileName = String.Empty) Then
                Me.OutputFileName = GetOutputTempFileName()
            End If

            Me.m_isDone = False

            Dim succeeded As Boolean = False
            ' Runs on the worker; UpdatePercentageProgress moves the control update onto the
            ' form's thread.
            Me.UpdatePercentageProgress(0)
            succeeded = MergeProgress()


            ' The end runs on the form's thread, where its state and the listeners of Completed
            ' and Failed belong; the form may have closed by then.
            Me._uiContext.Send(
                Sub(state)
                    ' Send blocks the worker until this runs, so m_isDone turns True before the
                    ' thread ends, and the event listeners run on the form's thread.
                    Me.m_isDone = True
                    Me.m_userComplete = True

                    If succeeded Then
                        RaiseEvent Completed()
                        ' Setting DialogResult on a form shown with ShowDialog closes it.
                        DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        RaiseEvent Failed()
                        DialogResult = System.Windows.Forms.DialogResult.Abort
                    End If
                End Sub, Nothing)

        End Sub

        ''' <summary>
        ''' Maps the format to its extension, with unlisted formats falling back to .wmv just as
        ''' GetCorrectFormat falls back to WMV, then appends it to a free base name.
        ''' </summary>
        Private Function GetOutputTempFileName() As String
            Dim extension As String = String.Empty

            Select Case Me.TransferArgs.Format
                Case Formats.WMV
                    extension = ".wmv"
                Case Formats.AVI
                    extension = ".avi"
                Case Formats.MPEG2
                    extension = ".mpg"
                Case Formats.WEBM
                    extension = ".webm"
                Case Else
                    extension = ".wmv"
            End Select

            Dim baseName = GenerateOutputFileName(FileName:="lastfinishedMergeFiles", Extension:=extension)

            Return String.Format("{0}{1}", baseName, extension)
        End Function

        ''' <summary>
        ''' Returns the first base name whose file does not yet exist in OutputFolder: with
        ''' lastfinishedMergeFiles.wmv and lastfinishedMergeFiles1.wmv present, it returns
        ''' lastfinishedMergeFiles2. The extension is used only for the check and is not part of the
        ''' result.
        ''' </summary>
        Private Function GenerateOutputFileName(FileName As String, Extension As String) As String

            Dim counter As Integer = 1
            Dim name As String = String.Format("{0}", FileName)

            If File.Exists(String.Format("{0}\{1}{2}", Me.OutputFolder.TrimEnd("\"c), name, Extension)) Then
                name = String.Format("{0}{1}", FileName, counter)
                While File.Exists(String.Format("{0}\{1}{2}", Me.OutputFolder.TrimEnd("\"c), name, Extension))
                    counter += 1
                    name = String.Format("{0}{1}", FileName, counter)
                End While
            End If

            Return name
        End Function

        ''' <summary>
        ''' On the worker thread InvokeRequired is True, so the method calls itself again through
        ''' Invoke on the form's thread and waits there until the controls are updated.
        ''' </summary>
        Private Sub UpdatePercentageProgress(percentageNumber As Integer)

            If (Me.InvokeRequired = True) Then
                Me.Invoke(New MethodInvoker(Sub() Me.UpdatePercentageProgress(percentageNumber)))
            Else
                Me.pgbrMerging.Value = percentageNumber
                Me.lblPercentCompleted.Text = String.Format("{0}{1}", percentageNumber, "%")
            End If
        End Sub

        ''' <summary>
        ''' Runs the cut requests one after another and returns the result of the last one run; an
        ''' empty request list returns False.
        ''' </summary>
        Private Function MergeProgress() As Boolean

            Dim arguments As List(Of ICutRequest) = ConstructArgs()

            'we will run ffmpeg sequencially
            RaiseEvent CutStarting()
            Dim valueReturned As Boolean = False

            'we need to add one event for process with ffmpeg
            For Each request In arguments
                ' The handler is attached only while each StartCut runs, so OnProgress is never
                ' subscribed twice and never left attached.
                AddHandler Me.m_FFMPEGWrapper.ProgressEvent, AddressOf OnProgress
                valueReturned = Me.m_FFMPEGWrapper.StartCut(request)
                RemoveHandler Me.m_FFMPEGWrapper.ProgressEvent, AddressOf OnProgress
                ' A failed or cancelled cut ends the job, so its failure is what is reported.
                If Not valueReturned Then Exit For
            Next
            ' The helper is disposed when the loop ends, whether every cut ran or one failed.
            Me.m_FFMPEGWrapper.Dispose()
            Return valueReturned
        End Function

        ''' <summary>
        ''' Builds one CutRequest per input file, each with the same output path and equal output
        ''' settings; only the start time and duration differ per clip.
        ''' </summary>
        Private Function ConstructArgs() As List(Of ICutRequest)

            Dim ffmpegCmdList = New List(Of ICutRequest)

            For i As Integer = 0 To Me.TransferArgs.InputFiles.Count - 1

                Dim request As New CutRequest

                request.InputFile = Me.TransferArgs.InputFiles(i)

                'we need to pass enough info to trim
                If Me.TransferArgs.TrimEnabled Then
                    'create the gap
                    CalculateGap(Me.TransferArgs.ClipDurations(i))
                    ' TimeSpan text is hours:minutes:seconds, so 480 seconds becomes 00:08:00.
                    request.StartTime = TimeSpan.FromSeconds(g_from).ToString
                    request.Duration = TimeSpan.FromSeconds(g_durationTime - g_from).ToString
                Else
                    ' Without trimming, each clip runs from its start for its full duration, so
                    ' 95.5 seconds becomes 00:01:35.5000000.
                    request.StartTime = "0"
                    request.Duration = TimeSpan.FromSeconds(Me.TransferArgs.ClipDurations(i)).ToString
                End If

                request.OutputFile = String.Format("{0}\{1}", Me.OutputFolder.TrimEnd("\"c), Me.OutputFileName)

                request.OutputSettings = GetCorrectFormat()
                ffmpegCmdList.Add(request)
            Next i

            Return ffmpegCmdList
        End Function

        ''' <summary>
        ''' Stores in g_from and g_durationTime the window covering the last TrimMinutes of a clip:
        ''' a 600 second clip with TrimMinutes 2 gives g_from 480 and a length of 120, which
        ''' ConstructArgs turns into start 00:08:00 and duration 00:02:00. A trim longer than the
        ''' clip makes g_from negative.
        ''' </summary>
        Private Sub CalculateGap(clipDurationInSeconds As Double)

            'the gui will handle any processment and validation
            Dim trimSeconds As Double = Me.TransferArgs.TrimMinutes * 60

            g_from = clipDurationInSeconds - trimSeconds
            g_durationTime = clipDurationInSeconds

        End Sub

        ''' <summary>
        ''' Fills the encoder settings from the profile that matches Format; numbers become text in
        ''' the invariant culture, so a rate such as 29.97 keeps its dot under any system locale.
        ''' </summary>
        Private Function GetCorrectFormat() As FormatSettings

            Dim activeProfile As New FormatSettings

            If (Me.TransferArgs.Format = Formats.MPEG2) Then
                activeProfile.Format = FFMPEGWrapper.Format.MPEG
                activeProfile.VideoCompressor = "libx264"
                activeProfile.FrameRate = Me.TransferArgs.MpegProfile.FrameRate.ToString(CultureInfo.InvariantCulture)
                activeProfile.BitRate = Me.TransferArgs.MpegProfile.VideoBitRate.ToString(CultureInfo.InvariantCulture)


                activeProfile.AudioCompressor = "aac"
                activeProfile.AudioBitRate = Me.TransferArgs.MpegProfile.AudioBitRate.ToString(CultureInfo.InvariantCulture)
                activeProfile.AudioFrequency = Me.TransferArgs.MpegProfile.AudioFrequency.ToString(CultureInfo.InvariantCulture)
                activeProfile.AudioChannels = "1"
                activeProfile.Dimension = Me.TransferArgs.MpegProfile.Width & "x" & Me.TransferArgs.MpegProfile.Height

            ElseIf (Me.TransferArgs.Format = Formats.AVI) Then

                activeProfile.Format = FFMPEGWrapper.Format.AVI
                activeProfile.VideoCompressor = "netvideo"
                activeProfile.FrameRate = Me.TransferArgs.AviProfile.FrameRate.ToString(CultureInfo.InvariantCulture)
                activeProfile.BitRate = "900000"


                activeProfile.AudioCompressor = "0x55"

                ' The audio bit rate is the frequency divided by 1000, so 44100 gives 44.1.
                activeProfile.AudioBitRate = (Me.TransferArgs.AviProfile.AudioFrequency / 1000).ToString(CultureInfo.InvariantCulture)

                activeProfile.AudioFrequency = Me.TransferArgs.AviProfile.AudioFrequency.ToString(CultureInfo.InvariantCulture)
                activeProfile.AudioChannels = "1"
                activeProfile.Dimension = Me.TransferArgs.AviProfile.Width & "x" & Me.TransferArgs.AviProfile.Height

            ElseIf (Me.TransferArgs.Format = Formats.WEBM) Then
                activeProfile.Format = FFMPEGWrapper.Format.WEBM
                activeProfile.VideoCompressor = "libvpx"
                activeProfile.FrameRate = Me.TransferArgs.WebmProfile.FrameRate.ToString(CultureInfo.InvariantCulture)
                activeProfile.BitRate = Me.TransferArgs.WebmProfile.VideoBitRate.ToString(CultureInfo.InvariantCulture)


                activeProfile.AudioCompressor = "libvorbis"

                ' The WEBM audio settings are fixed values, not read from WebmProfile.
                activeProfile.AudioBitRate = "160000" ' we havent refresh this from the HNS
                activeProfile.AudioFrequency = "44100"
                activeProfile.AudioChannels = "1"
                activeProfile.Dimension = Me.TransferArgs.WebmProfile.Width & "x" & Me.TransferArgs.WebmProfile.Height
            Else
                ' Any format other than MPEG2, AVI or WEBM is encoded as WMV.
                activeProfile.Format = FFMPEGWrapper.Format.WMV2
                activeProfile.VideoCompressor = "wmv2"

                activeProfile.FrameRate = Me.TransferArgs.WmvProfile.FrameRate.ToString(CultureInfo.InvariantCulture)
                activeProfile.BitRate = Me.TransferArgs.WmvProfile.VideoBitRate.ToString(CultureInfo.InvariantCulture)

                activeProfile.AudioCompressor = "wmav2"
                activeProfile.AudioBitRate = Me.TransferArgs.WmvProfile.AudioBitRate.ToString(CultureInfo.InvariantCulture)
                activeProfile.AudioFrequency = Me.TransferArgs.WmvProfile.AudioFrequency.ToString(CultureInfo.InvariantCulture)
                activeProfile.AudioChannels = "1"
                activeProfile.Dimension = Me.TransferArgs.WmvProfile.Width & "x" & Me.TransferArgs.WmvProfile.Height
            End If

            Return activeProfile
        End Function

        ''' <summary>
        ''' Values above 100 are dropped, so the bar and the label never go past 100 percent.
        ''' </summary>
        Private Sub OnProgress(sender As Object, e As ProgressEventArgs)

            'have to update the progress bar 
            If e.Percent <= 100 Then
                UpdatePercentageProgress(e.Percent)
            End If
        End Sub

        ''' <summary>
        ''' Interrupts the running ffmpeg cut and raises Failed; CancelOperation raises Cancelled
        ''' right after, so listeners of a cancelled merge receive both events.
        ''' </summary>
        Private Sub InternalAborting()
            Me.m_FFMPEGWrapper.InterruptOperation()
            RaiseEvent Failed()
        End Sub

        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            CancelOperation()
        End Sub

    #End Region

    #Region "merge Module"

        ' when the user select merging the audio (that is information that is merege in the gui before this class starts) 
        ' then will call the merge module to start join every red[ , yellow[, green] files that were open.
        ' the only needed info will be the patch and such
        ' no logic will be apply here.
        Public Function StartCut(args As CutJob) As Integer

            GlobalIO.WriteLog("MergeRecordedFiles")

            Me.TransferArgs = args
            Me.MergeStart()

        End Function

        ' should be moved to the proper module
        Public Function GetOutputFilePaths() As List(Of String)
            Dim files As New List(Of String)
            ' if the name is incorrect then the clients code should delete the file
            files.Add(String.Format("{0}\{1}", Me.OutputFolder.TrimEnd("\"c), Me.OutputFileName))
            Return files

        End Function

    #End Region


        ''' <summary>
        ''' Only closes started by the user are checked; while the work is still running, the close
        ''' goes through the confirmation in CancelOperation and is cancelled unless that returns
        ''' True.
        ''' </summary>
        Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            If (e.CloseReason = CloseReason.UserClosing) Then
                If Not Me.m_userComplete Then
                    If Not CancelOperation() Then
                        e.Cancel = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Asks the user to confirm and, on Yes, stops the work and sets DialogResult to Cancel,
        ''' which closes the dialog. Returns True only when it cancelled the work; a disabled Cancel
        ''' button, a No answer or a merge that is already done all give False.
        ''' </summary>
        Private Function CancelOperation() As Boolean
            Globals.GlobalIO.WriteLog("Cancel button pressed")

            If (btnCancel.Enabled = False) Then Return False

            ' Reset first, so any path that does not reach a cancel branch returns False.
            Me.m_userComplete = False

            Dim result As DialogResult

            Dim message = String.Empty
            Dim caption = String.Empty


            If (Me._recoveryMode) Then
                message = GetText(Messages.msgCloseMergingFileMessage, "", "", "", "", "")
                caption = GetText(Messages.msgCloseMergingFileCaption, "", "", "", "", "")
            Else
                message = GetText(Messages.msgClosingWaitMessage, "", "", "", "", "")
                caption = GetText(Messages.msgCaptionClosing, "", "", "", "", "")
            End If

            ' Empty texts are only logged; the box is still shown.
            If String.IsNullOrEmpty(message) Then
                GlobalIO.WriteLog("Empty message suggest to use Texts resource file.")
            End If

            If String.IsNullOrEmpty(caption) Then
                GlobalIO.WriteLog("Empty caption suggest to use Texts resource file.")
            End If

            result = ShowMessage(message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                                 MessageBoxDefaultButton.Button2)
            If (result = System.Windows.Forms.DialogResult.Yes) Then
                If (Me._recoveryMode) Then
                    If IsNothing(Me._recovery) Then
                        GlobalIO.WriteLog("wtf....cancel recovery")
                    Else
                        Me._recovery.StopRecovery()
                    End If
                    Me.m_userComplete = True
                    Me.m_isDone = True
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Else
                    ' A merge that has already finished is not cancelled, and m_userComplete then
                    ' stays False.
                    If (Not Me.m_isDone) Then
                        GlobalIO.WriteLog("Cancel merge")
                        Me.InternalAborting()
                        RaiseEvent Cancelled()
                        Me.m_userComplete = True
                        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    End If
                End If
            End If

            Return Me.m_userComplete
        End Function

        ''' <summary>
        ''' Steps the bar by one per tick and wraps from 100 back to 0, giving a looping display in
        ''' Blocks style.
        ''' </summary>
        Private Sub tmrUpdateProgressbar_Tick(sender As Object, e As EventArgs) Handles _tmrUpdateProgressbar.Tick
            If Me.pgbrMerging.Value < 100 Then
                Me.pgbrMerging.Value += 1
            Else
                Me.pgbrMerging.Value = 0
            End If
        End Sub

        ''' <summary>
        ''' RecoverFiles may raise this on another thread; the handler calls itself again on the
        ''' form's thread, so RecoveredFilesReady listeners always run there.
        ''' </summary>
        Private Sub ProcessingFinished_Handler(args As List(Of String)) Handles _recovery.RecoveryOfFileCompleted
            If Me.InvokeRequired Then
                Me.Invoke(New Action(Of List(Of String))(AddressOf ProcessingFinished_Handler), args)
                Return
            End If

            RaiseEvent RecoveredFilesReady(args)

        End Sub

    #Region "Properties"

        ''' <summary>
        ''' When True, a successful recovery leaves the form open instead of closing it with OK.
        ''' </summary>
        Public Property KeepOpen As Boolean = False

        Public ReadOnly Property IsOperationDone() As Boolean
            Get
                Return Me.m_isDone
            End Get
        End Property

        ''' <summary>
        ''' Refreshes the cached list from the live RecoverFiles when there is one. After
        ''' RecoveryStop it returns the last copy, and in cut mode, where no list was created, it
        ''' returns Nothing.
        ''' </summary>
        Public ReadOnly Property RecoveredFiles() As List(Of String)
            Get
                If (Not IsNothing(Me._recovery)) Then Me.m_listOfRecoveredFiles = Me._recovery.ListOfRecoveredFiles
                Return Me.m_listOfRecoveredFiles
            End Get
        End Property

    #End Region

    #Region "Events"
        Public Event Completed As CompletedHandler
        Public Event Failed As FailedHandler
        Public Event Cancelled As CancelledHandler
        Public Event CutStarting As CutStartingHandler

        Public Event RecoveredFilesReady As RecoveredFilesHandler
    #End Region

    #Region "Attributes"

        Private TransferArgs As CutJob
        ''' <summary>
        ''' g_from and g_durationTime hold CalculateGap's result in seconds and are read right after
        ''' it in ConstructArgs.
        ''' </summary>
        Private g_from As Double
        Private g_durationTime As Double
        ''' <summary>
        ''' m_isDone is True once a merge has reported its end or a recovery was cancelled;
        ''' m_userComplete is True once the form may close without asking the user.
        ''' </summary>
        Private m_isDone As Boolean
        Private m_userComplete As Boolean
        Private ReadOnly _recoveryMode As Boolean = False
        Private TransferRecoverArgs As RecoveryRequest
        Private m_listOfRecoveredFiles As List(Of String)
        Private WithEvents _recovery As RecoverFiles = Nothing
        Private WithEvents _tmrUpdateProgressbar As System.Windows.Forms.Timer
        ''' <summary>
        ''' Created in each constructor and disposed by MergeProgress at the end of a cut job.
        ''' </summary>
        Private ReadOnly m_FFMPEGWrapper As FfmpegHelper
        ''' <summary>
        ''' The thread that started the work, where its end is reported.
        ''' </summary>
        Private _uiContext As SynchronizationContext
        ''' <summary>
        ''' Empty means not chosen yet; Merge then fills in the temp folder and a free file name.
        ''' </summary>
        Public Property OutputFolder As String = String.Empty
        Private Property OutputFileName As String = String.Empty
    #End Region

    End Class
End Namespace
