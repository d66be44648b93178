/*
 * Runs a batch of media files through a scripted validation while a modal progress dialog is
 * shown, and reports each file's result to the host through events and a late-bound callback.
 * VerifyFile copies settings into GlobalsMod, probes for installed decoders, and then blocks in
 * ShowDialog. The dialog's StartAddingFiles event starts one STA worker thread, which walks the
 * file list and creates a fresh XmlManager and MediaFileValidator for each file. RunScanSteps then
 * executes script steps, bound by name to validator methods, until a step does not advance. The
 * manager's "File pass", "File fail" and "File abort" commands update counters, call the host, or
 * stop the run through the GlobalsMod.m_StayInLoop and IsTestAborted flags, which both threads
 * read and write.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Collections;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Threading;
using System.Windows;
using System.Globalization;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;

using MediaCompatibility;
using ErrorReporter;
using MCore;

namespace TestEngine
{
    /// <summary>
    /// FileTestEngine class is the main class of the TestEngine module.
    /// This class is exposed as a public API for the TestEngine dll.
    /// </summary>
    public sealed partial class FileTestEngine : IDisposable
    {
        #region Events

        /// <summary>
        /// Raised at the end of a non-empty run: with Accept when the run was not aborted, and with
        /// Canceled when it was aborted while GlobalsMod.IsLoaded was still false.
        /// </summary>
        public event EventHandler<FileAddingCompleteEventArgs> FileAddingCompletion;

        /// <summary>
        /// Raised from the command handler for each file whose script reports "File fail", with a
        /// null sender, the file's full path and the text of the last error.
        /// </summary>
        public event EventHandler<FileSkipEventArgs> FileSkipped;

        /// <summary>
        /// Static, so subscribers hear it from every engine; RaiseEnableWarningMessage raises it
        /// with a null sender.
        /// </summary>
        public static event EventHandler<EnableWarningMessageEventArgs> EnableWarningMessageButton;

        /// <summary>
        /// Static like the warning event; RaiseShowHelper raises it with a null sender.
        /// </summary>
        public static event EventHandler<EventArgs> ShowHelper;

        /// <summary>
        /// Raised on the worker thread when adding files throws, so handlers that touch UI must
        /// marshal to their own thread.
        /// </summary>
        public event EventHandler<ShowErrorReportEventArgs> ShowErrorReport;

        /// <summary>
        /// Forwards the add-file dialog's Shown event, with the dialog as sender.
        /// </summary>
        public event EventHandler<EventArgs> AddFileDialogShown;

        /// <summary>
        /// Raised instead of FileAddingCompletion when a run is aborted after GlobalsMod.IsLoaded
        /// has been set to true.
        /// </summary>
        public event EventHandler<EventArgs> CloseApplication;

        #endregion

        #region Private DataMembers
        XmlManager withEventsField_xmlMgr;
        /// <summary>
        /// The setter moves the CommandCalled subscription from the old manager to the new one. A
        /// new manager is assigned for every file, so without the unsubscribe a previous file's
        /// manager could still drive this engine's counters and flags.
        /// </summary>
        XmlManager xmlMgr
        {
            get { return withEventsField_xmlMgr; }
            set
            {
                if (withEventsField_xmlMgr != null)
                {
                    withEventsField_xmlMgr.CommandCalled -= xmlMgr_CommandCalled;
                }

                withEventsField_xmlMgr = value;
                if (withEventsField_xmlMgr != null)
                {
                    withEventsField_xmlMgr.CommandCalled += xmlMgr_CommandCalled;
                }
            }
        }

        AddFileForm withEventsField_dlgAddFile;
        /// <summary>
        /// Same subscription pattern for the dialog. VerifyFile assigns a new dialog per run, and
        /// its three events drive the worker start, the Shown forwarding and the cancel path.
        /// </summary>
        AddFileForm dlgAddFile
        {
            get { return withEventsField_dlgAddFile; }
            set
            {
                if (withEventsField_dlgAddFile != null)
                {
                    withEventsField_dlgAddFile.StartAddingFiles -= dlgAddFile_StartAddingFiles;
                    withEventsField_dlgAddFile.Shown -= dlgAddFile_Shown;
                    withEventsField_dlgAddFile.AddingCompleteOrCanceled -= dlgAddFile_AddingCompleteOrCanceled;
                }

                withEventsField_dlgAddFile = value;
                if (withEventsField_dlgAddFile != null)
                {
                    withEventsField_dlgAddFile.StartAddingFiles += dlgAddFile_StartAddingFiles;
                    withEventsField_dlgAddFile.Shown += dlgAddFile_Shown;
                    withEventsField_dlgAddFile.AddingCompleteOrCanceled += dlgAddFile_AddingCompleteOrCanceled;
                }
            }
        }

        /// <summary>
        /// Video size limits. 0 means unset, and VerifyFile then writes -1 to the matching
        /// GlobalsMod limit; the property setters write any value straight through.
        /// </summary>
        private int maxVidH = 0;
        private int maxVidW = 0;
        private int minVidH = 0;
        private int minVidW = 0;

        private bool gbl_ShowMoreInfo = true;

        /// <summary>
        /// Step currently being executed by RunScanSteps, bound to mediaValidator.
        /// </summary>
        private ScanStepHandler InvokeFunction;
        private MediaFileValidator mediaValidator;
        /// <summary>
        /// Number of files still expected to pass. VerifyFile sets it to the list length, and it
        /// drops only on "File pass", so failed files keep it above zero.
        /// </summary>
        private int filesToAdd = 0;

        /// <summary>
        /// Host callback passed to VerifyFile; it is used only through a late-bound call to its
        /// Invoke member in UpdateTable.
        /// </summary>
        private object api;
        private string[] fileNames = null;
        /// <summary>
        /// Full paths of files reported by "File fail", appended to by the command handler.
        /// </summary>
        private List<string> notSupportedFiles = new List<string>();
        /// <summary>
        /// Created in VerifyFile but started only when the dialog raises StartAddingFiles;
        /// StopTestThreads joins it or aborts it.
        /// </summary>
        private Thread addFileThread;
        #endregion

        #region Public Properties

        /// <summary>
        /// Identifies the type of media in the file that is not supported by the calling application
        /// </summary>
        public GlobalsMod.MediaFileFormats FormatsNotSupported { get; set; }

        /// <summary>
        /// Indicates whether to show the More Info button or not
        /// </summary>
        /// <returns>
        /// <para>true: Shows more info.</para>
        /// <para>false: Hides more info.</para>
        /// </returns>
        /// <remarks>This property will be set by the calling application</remarks>
        [DefaultValue(true)]
        public bool ShowMoreInfo
        {
            get { return gbl_ShowMoreInfo; }
            set { gbl_ShowMoreInfo = value; }
        }

        /// <summary>
        /// Gets or Sets Height of Video File
        /// </summary>
        /// <value>An Integer Value. minimum value -1, means no value set for this property</value>
        /// <returns>An Integer Value</returns>
        public int MaximumVideoHeight
        {
            get { return maxVidH; }
            set
            {
                // Writes through to the global limit at once; VerifyFile replaces a value of 0
                // with -1 in GlobalsMod when a run starts.
                maxVidH = value;
                GlobalsMod.MaxHeight = value;
            }
        }

        /// <summary>
        /// Gets or Sets Width of video file
        /// </summary>
        /// <value>An Integer Value. minimum value -1, means no value set for this property</value>
        /// <returns>An Integer Value</returns>
        public int MaximumVideoWidth
        {
            get { return maxVidW; }
            set
            {
                maxVidW = value;
                GlobalsMod.MaxWidth = value;
            }
        }

        public int MinimumVideoHeight
        {
            get { return minVidH; }
            set
            {
                minVidH = value;
                GlobalsMod.MinHeight = value;
            }
        }

        public int MinimumVideoWidth
        {
            get { return minVidW; }
            set
            {
                minVidW = value;
                GlobalsMod.MinWidth = value;
            }
        }

        internal static ArrayList fileAddingReasons = new ArrayList();
        public static ArrayList FileAddingReason
        {
            get
            {
                // Recreated on demand, so callers never get null even after the field has been
                // cleared.
                if (fileAddingReasons == null)
                    fileAddingReasons = new ArrayList();
                return fileAddingReasons;
            }
        }

        private bool g_showScan = true;
        public bool ShowScan
        {
            get { return g_showScan; }
            set { g_showScan = value; }
        }

        /// <summary>
        /// Count of "File pass" commands in the current run; VerifyFile resets it to 0.
        /// </summary>
        private int _FilesAdded = 0;
        public int FilesAdded
        {
            get
            {
                return _FilesAdded;
            }
        }

        /// <summary>
        /// Moves from Idle to Testing just before the dialog opens, and to TestCompleted once the
        /// worker has stopped. It stays TestCompleted until a later VerifyFile reaches the dialog
        /// again.
        /// </summary>
        private TestStatus _testStatus = TestStatus.Idle;
        public TestStatus TestingStatus
        {
            get
            {
                return _testStatus;
            }
        }
        #endregion

        #region Methods
        #region Public Method

        /// <summary>
        ///     Constructor of this Module
        /// </summary>
        public FileTestEngine(BugReporter errorReportGenerator, bool showScanDialog)
        {

            try
            {
                // Captures the caller's culture so the worker thread can apply the same culture by
                // name in AddSelectedFiles.
                GlobalsMod.Culture = new CultureInfo(System.Globalization.CultureInfo.CurrentCulture.Name);

                // Checked first because GlobalsMod logging is wired to this reporter on the next
                // two lines.
                if (errorReportGenerator == null)
                {
                    throw new ArgumentNullException("ERRORREPORTER CAN NOT BE NULL");
                }

                GlobalsMod.LogWriter = errorReportGenerator;
                GlobalsMod.LogSource = errorReportGenerator.CreateQueue("TestEngine");

                g_showScan = showScanDialog;

                _testStatus = TestStatus.Idle;
            }
            catch (ArgumentNullException ex)
            {
                // Logs the null argument before rethrowing it to the caller.
                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "{0}Exception : {1}", Environment.NewLine, ex.Message));
                throw;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public void Dispose()
        {
            // Only stops the worker thread; VerifyFile itself releases the dialog and the shared
            // media services.
            StopTestThreads();
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Blocks the caller until the whole run ends. It returns false only for an empty list and
        /// true otherwise, and the outcome is delivered through events. LinkDemand requires the
        /// immediate caller to hold unmanaged-code permission.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        public bool VerifyFile(ProductName testForApp, string[] fileNames, object addFileDelegate, IntPtr mainUIHandle, MediaTestMode mediaMode, FileTestMode fileTypeMode)
        {
            // A dimension left at 0 means no limit, so -1 is written for it. Example: with only
            // MaximumVideoWidth = 1920 set, MaxWidth is 1920 and the other three limits become -1.
            if (maxVidH == 0)
                GlobalsMod.MaxHeight = -1;

            if (maxVidW == 0)
                GlobalsMod.MaxWidth = -1;

            if (minVidH == 0)
                GlobalsMod.MinHeight = -1;

            if (minVidW == 0)
                GlobalsMod.MinWidth = -1;

            GlobalsMod.ShowMoreInfo = gbl_ShowMoreInfo;

            // Cleared for each run. If an abort happens after something sets it true, the run ends
            // with CloseApplication rather than a Canceled completion.
            GlobalsMod.IsLoaded = false;

            GlobalsMod.WriteIntoLog("FileTestEngine.VerifyFile()");

            GlobalsMod.WriteIntoLog("GlobalsMod.ShowMoreInfo = " + GlobalsMod.ShowMoreInfo.ToString());

            // Kept as state shared with the worker thread, which reads fileNames and calls api.
            this.fileNames = fileNames;
            this.api = addFileDelegate;
            // Assigning through the property subscribes this engine to the new dialog's events.
            this.dlgAddFile = new AddFileForm();

            GlobalsMod.MediaMode = mediaMode;
            GlobalsMod.TestMode = fileTypeMode;
            GlobalsMod.TestForApp = testForApp;

            // A null list throws only after the globals above have already been updated.
            if (fileNames == null)
            {
                throw new ArgumentNullException("FILE LIST CAN NOT BE NULL");
            }
            else
            {
                filesToAdd = fileNames.Length;
                _FilesAdded = 0;
            }

            // Both flags are shared with the worker and the command handler. StayInLoop true keeps
            // the run going, and IsTestAborted false lets scan steps execute.
            GlobalsMod.m_StayInLoop = true;
            GlobalsMod.IsTestAborted = false;

            this.dlgAddFile.pbarAddFilePercentage.Maximum = this.fileNames.Length;
            this.dlgAddFile.pbarAddFilePercentage.Minimum = 0;

            // The thread is only prepared here; the dialog starts it through StartAddingFiles. The
            // apartment state must be set before Start, and IsBackground keeps the thread from
            // holding the process open.
            addFileThread = new Thread(new ThreadStart(AddingFileThread));
            addFileThread.IsBackground = true;
            addFileThread.SetApartmentState(ApartmentState.STA);
            addFileThread.Name = "FileTestEngineAddingFileThread";

            // no file to verify
            if (fileNames.Length == 0)
            {
                // An empty list returns false without opening the dialog or raising any event, and
                // the prepared thread is never started.
                dlgAddFile.Dispose();
                return false;
            }

            // Decoder flags are refreshed on every run before any file is scanned.
            DetectMediaDecoders();

            // Reading Handle forces the dialog's window to be created, so the worker can marshal
            // calls through ParentControl once it runs.
            GlobalsMod.ParentControl = System.Windows.Forms.Control.FromHandle(dlgAddFile.Handle);

            GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture,
                "{0}GlobalsMod.g_MainFormHandle Before Invoke() = {1}", Environment.NewLine, g_showScan.ToString()));

            if (g_showScan == false)
            {
                // Opacity 0 keeps the dialog modal and processing its events while hiding it from
                // the user.
                dlgAddFile.threadSafeSetter.SetCtrlProperty<double>(dlgAddFile, "Opacity", 0.00);

                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture,
                    "{0}dlgAddFile.threadSafeSetter.SetCtrlProperty<double>(dlgAddFile, Opacity, 0.00) showScan - {1}", Environment.NewLine, g_showScan.ToString()));

            }

            // Services left from a previous run are disposed before a fresh instance is created
            // for this one.
            if (GlobalsMod.MediaInfoServices != null)
            {
                GlobalsMod.MediaInfoServices.Dispose();
                GlobalsMod.MediaInfoServices = null;
            }

            GlobalsMod.MediaInfoServices = new DSMediaInfoServices();

            _testStatus = TestStatus.Testing;

            // Blocks until the dialog closes, which the worker does at the end of the run.
            dlgAddFile.ShowDialog(System.Windows.Forms.Control.FromHandle(mainUIHandle));

            GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture,
                "{0}GlobalsMod.g_MainFormHandle After Invoke()", Environment.NewLine));

            // Polls every 200 ms until StayInLoop is false, so the cleanup below does not start
            // while the flag still marks the run as in progress.
            while (GlobalsMod.m_StayInLoop)
            {
                Thread.Sleep(200);
            }

            GlobalsMod.WriteIntoLog("while (GlobalsMod.m_StayInLoop)\r\n\r\n");

            _testStatus = TestStatus.TestCompleted;

            // Exchange takes the instance and leaves null in a single step. The worker's cleanup
            // does the same, so whichever side runs first disposes the services and the other sees
            // null.
            DSMediaInfoServices mediaInfoServices = Interlocked.Exchange(ref GlobalsMod.MediaInfoServices, null);
            if (mediaInfoServices != null)
            {
                mediaInfoServices.Dispose();
            }

            if (GlobalsMod.MediaInfoHandle != null)
            {
                GlobalsMod.MediaInfoHandle.Close();

                GlobalsMod.MediaInfoHandle = null;
            }

            // Stops the worker, waiting up to half a second, before disposing the dialog it
            // updates.
            StopTestThreads();
            dlgAddFile.Dispose();

            // An abort before IsLoaded gives Canceled, and an abort after it gives
            // CloseApplication. Any other ending gives Accept, including a run in which every file
            // failed.
            if (GlobalsMod.IsTestAborted == true)
            {
                if (GlobalsMod.IsLoaded)
                {
                    if (this.CloseApplication != null)
                        CloseApplication(this, new EventArgs());
                }
                else
                {
                    if (this.FileAddingCompletion != null)
                        this.FileAddingCompletion(this, new FileAddingCompleteEventArgs(GlobalsMod.Result.Canceled));
                }
            }
            else
            {
                // result is OK
                if (this.FileAddingCompletion != null)
                    this.FileAddingCompletion(this, new FileAddingCompleteEventArgs(GlobalsMod.Result.Accept));
            }

            // True means the run took place, not that any file was accepted.
            return true;
        }

        /// <summary>
        /// Requests an abort through the same path as cancelling from the dialog; the run ends once
        /// the worker sees the flags.
        /// </summary>
        public void StopVerifyingFiles()
        {
            this.CancelAddingFiles();
        }

        #endregion

        #region Private Method

        #region RaiseEvent

        void RaiseShowErrorReport(string message, Exception ex)
        {
            if (ShowErrorReport != null)
            {
                ShowErrorReport(this, new ShowErrorReportEventArgs(message, ex));
            }
        }

        /// <summary>
        /// Copies the static event into a local, so the null check and the call use the same
        /// handler list even if a subscriber detaches in between.
        /// </summary>
        static internal void RaiseEnableWarningMessage(bool enable)
        {
            EventHandler<EnableWarningMessageEventArgs> eh = EnableWarningMessageButton;
            if (eh != null)
                eh(null, new EnableWarningMessageEventArgs(enable));
        }

        static internal void RaiseShowHelper()
        {
            EventHandler<EventArgs> eh = ShowHelper;
            if (eh != null)
                eh(null, new EventArgs());
        }

        void RaiseAddFileDialogShown(object sender, EventArgs e)
        {
            if (AddFileDialogShown != null)
            {
                AddFileDialogShown(sender, e);
            }
        }

        #endregion

        /// <summary>
        /// Sets the global decoder flags for the current product. It asks DSMediaInfoServices first
        /// and returns when that works. Only if that throws does it fall back to creating
        /// individual COM decoders by class id.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        static internal void DetectMediaDecoders()
        {
            GlobalsMod.HasMpeg12Decoder = false;
            GlobalsMod.HasMpegableDecoder = false;

            // Product key passed to the media services; a product not listed below keeps "DMCP".
            string productKey = "DMCP";
            if (GlobalsMod.TestForApp == ProductName.DMCP)
                productKey = "DMCP";
            else if (GlobalsMod.TestForApp == ProductName.DAP)
                productKey = "DAP";
            else if (GlobalsMod.TestForApp == ProductName.TELVOZO)
                productKey = "TELVOZO";
            else if (GlobalsMod.TestForApp == ProductName.MSR)
                productKey = "MSR";
            else if (GlobalsMod.TestForApp == ProductName.DMC)
                productKey = "DMC";

            using (DSMediaInfoServices services = new DSMediaInfoServices(productKey, true))
            {
                try
                {
                    // This path sets only the MPEG-1/2 and MPEGable flags; the MPEG-4 and AMR
                    // flags keep their earlier values.
                    GlobalsMod.HasMpeg12Decoder = services.IsMPEG12DecoderPresent;
                    GlobalsMod.HasMpegableDecoder = services.IsMPEGableDecoderPresent;
                    return;
                }
                catch (Exception ex)
                {
                    GlobalsMod.WriteIntoLog(Environment.NewLine + string.Format(CultureInfo.InvariantCulture,
                        "Exception : {0}{1}{2}{3}", ex.Message, Environment.NewLine, Environment.NewLine, ex.StackTrace) + Environment.NewLine);
                }
            }

            try
            {
                // MPEG-1/2 support needs both the GPL MPEG decoder and the AC3 decoder; if the
                // first cannot be created, the flag stays false from the reset above. Each object
                // created is released at once, since only its presence matters.
                object decoder = ClassId.COCreateInstance(ClassId.GPLMpegDecoder);
                if (decoder != null)
                {
                    Marshal.ReleaseComObject(decoder);
                    decoder = ClassId.COCreateInstance(ClassId.AC3Decoder);
                    if (decoder != null)
                    {
                        GlobalsMod.HasMpeg12Decoder = true;
                        Marshal.ReleaseComObject(decoder);
                    }
                    else
                    {
                        GlobalsMod.HasMpeg12Decoder = false;
                    }
                    decoder = null;
                }

                decoder = ClassId.COCreateInstance(ClassId.DicasMpeg4VideoDecoder);
                if (decoder != null)
                {
                    GlobalsMod.HasMpeg4VideoDecoder = true;
                    Marshal.ReleaseComObject(decoder);
                    decoder = null;
                }
                else
                {
                    GlobalsMod.HasMpeg4VideoDecoder = false;
                }

                decoder = ClassId.COCreateInstance(ClassId.DicasMpeg4AudioDecoder);
                if (decoder != null)
                {
                    GlobalsMod.HasMpeg4AudioDecoder = true;
                    Marshal.ReleaseComObject(decoder);
                    decoder = null;
                }
                else
                {
                    GlobalsMod.HasMpeg4AudioDecoder = false;
                }

                decoder = ClassId.COCreateInstance(ClassId.DecoderDicasAMR);
                if (decoder != null)
                {
                    GlobalsMod.HasAmrDecoder = true;
                    Marshal.ReleaseComObject(decoder);
                    decoder = null;
                    // Returning here only skips the fall-through below, which sets the AMR flag to
                    // false when the decoder is missing.
                    return;
                }

                GlobalsMod.HasAmrDecoder = false;
            }
            catch (Exception ex)
            {
                // An exception leaves any flag not yet reached at whatever value it held before
                // this call.
                GlobalsMod.WriteIntoLog(Environment.NewLine + string.Format(CultureInfo.InvariantCulture,
                    "Exception : {0}{1}{2}{3}", ex.Message, Environment.NewLine, Environment.NewLine, ex.StackTrace) + Environment.NewLine);
            }
        }

        /// <summary>
        /// Handles script commands from the current XmlManager; it is also called directly for
        /// cancels and for missing steps. CompareString with textCompare false is a case-sensitive
        /// comparison that returns 0 on a match.
        /// </summary>
        private void xmlMgr_CommandCalled(object sender, CommandEventArgs e)
        {
            if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Command, "File abort", false) == 0)
            {
                // Abort ends both the worker loop and the wait in VerifyFile, and stops steps from
                // running for later files.
                GlobalsMod.m_StayInLoop = false;
                GlobalsMod.IsTestAborted = true;
            }
            else if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Command, "File pass", false) == 0)
            {

                // A pass that arrives after an abort is ignored, so it cannot clear the abort
                // flags or count the file.
                if (GlobalsMod.m_StayInLoop == false && GlobalsMod.IsTestAborted == true)
                    return;
                // Counts the file and re-arms the loop flags for the next one.
                _FilesAdded += 1;

                GlobalsMod.m_StayInLoop = true;
                GlobalsMod.IsTestAborted = false;

                // Example: after 2 passes in a list of 5 files, the label reads Added '2' on one
                // line and Scanned '5' on the next.
                dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblFileAddedCount, "Text",
                    string.Format(CultureInfo.InvariantCulture, "Added \'{0}\'\r\nScanned \'{1}\'", _FilesAdded, fileNames.Length));

                if (GlobalsMod.MediaMode == MediaTestMode.Data)
                {
                    // Sends the validator's record to the host on the dialog's thread; Invoke
                    // blocks the worker until the host returns.
                    dlgAddFile.Invoke(new MediaModeHandler(UpdateTable), MediaTestMode.Data);
                }
                else
                {
                    dlgAddFile.Invoke(new MediaModeHandler(UpdateTable), MediaTestMode.MediaInfoAndDirectshow);
                }

                // Decremented only here; the worker stops early once it reaches 0.
                filesToAdd -= 1;

            }
            else if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Command, "File fail", false) == 0)
            {
                GlobalsMod.m_StayInLoop = true;
                GlobalsMod.IsTestAborted = false;

                // The path is rebuilt from the dialog labels the worker set for the current file.
                notSupportedFiles.Add(Path.Combine(dlgAddFile.lblCurrentFilePath.Text, dlgAddFile.lblFileNameValue.Text));

                FailureReasons reasons = new FailureReasons();

                reasons.Reason = GlobalsMod.LastError;

                // Raised with a null sender. The file still advances i in the worker, so the run
                // moves on to the next file.
                if (this.FileSkipped != null)
                    this.FileSkipped(null, new FileSkipEventArgs(Path.Combine(dlgAddFile.lblCurrentFilePath.Text, dlgAddFile.lblFileNameValue.Text), reasons.ToString()));
            }
        }

        /// <summary>
        /// Runs the script's steps for the current file by recursion. Each step is looked up by
        /// name and executed, and its integer result is handed to ProcessCase. The next step runs
        /// only on FunctionSuccess, so recursion depth grows with the number of successful steps.
        /// </summary>
        private void RunScanSteps()
        {
            string func = xmlMgr.GetNextFunctionName();
            GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "{0}Invoked function = {1}", Environment.NewLine, func));

            InvokeFunction = GetDelegate(func);

            // A step name with no matching validator method ends the script, and the file is
            // treated as passed.
            if (InvokeFunction == null)
            {
                GlobalsMod.m_StayInLoop = false;

                GlobalsMod.WriteIntoLog(Environment.NewLine + "Metod not found (Function -" + func + ")");

                xmlMgr_CommandCalled(this, new CommandEventArgs("File pass"));
            }
            else
            {
                // Executes the validator method on this worker thread.
                int result = InvokeFunction();

                if (xmlMgr.ProcessCase(result) == XmlManager.CaseOutcome.FunctionSuccess)
                {
                    RunScanSteps();
                }
            }
        }

        // Binds a script step's name to the validator's step of that name; null when there is none.
        private ScanStepHandler GetDelegate(string functionName)
        {
            // Binding is case-sensitive and needs a parameterless instance method on
            // mediaValidator that returns int. With throwOnBindFailure false, a mismatch returns
            // null instead of throwing.
            return (ScanStepHandler)Delegate.CreateDelegate(typeof(ScanStepHandler), mediaValidator, functionName, false, false);
        }

        #region DlgAddFileSupportingMethod

        /// <summary>
        /// Hands the current record to the host's delegate through the VB late binder, calling its
        /// Invoke member with the record as the only argument. After the call, a true copy-back
        /// flag means the argument matched a ByRef parameter, so the record, possibly edited by the
        /// host, is converted back and stored in the validator.
        /// </summary>
        private void UpdateTable(MediaTestMode test_Mode)
        {
            if (test_Mode == MediaTestMode.Data)
            {
                object[] args = new object[] { mediaValidator.DataInfo };
                bool[] argsMasks = new bool[] { true };

                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateCall(api, null, "Invoke", args,
                    null, null, argsMasks, true);
                if (argsMasks[0])
                {
                    mediaValidator.DataInfo = (GlobalsMod.DataInfoRecord)Microsoft.VisualBasic.CompilerServices.Conversions.ChangeType(args[0], typeof(GlobalsMod.DataInfoRecord));
                }
            }
            else
            {
                // Modes other than Data send the media record instead of the data record.
                object[] args = new object[] { mediaValidator.MediaInfo };
                bool[] argsMasks = new bool[] { true };

                Microsoft.VisualBasic.CompilerServices.NewLateBinding.LateCall(api, null, "Invoke", args,
                    null, null, argsMasks, true);
                if (argsMasks[0])
                {
                    mediaValidator.MediaInfo = (GlobalsMod.MediaInfoRecord)Microsoft.VisualBasic.CompilerServices.Conversions.ChangeType(args[0], typeof(GlobalsMod.MediaInfoRecord));
                }
            }
        }

        #endregion

        #region AddFileThread

        /// <summary>
        /// Waits up to 0.5 seconds for the worker and aborts it if it is still running. Errors are
        /// logged and not thrown, so Dispose and VerifyFile carry on.
        /// </summary>
        private void StopTestThreads()
        {
            try
            {
                if (addFileThread != null && addFileThread.IsAlive)
                {
                    if (!addFileThread.Join(TimeSpan.FromSeconds(0.5)))
                    {
                        addFileThread.Abort();
                    }
                }
            }
            catch (Exception ex)
            {
                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture,
                    "{0}Exception : {1}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace));
            }
        }

        /// <summary>
        /// Closing or cancelling the dialog is turned into a "File abort" command.
        /// </summary>
        private void dlgAddFile_AddingCompleteOrCanceled(object sender, System.EventArgs e)
        {
            CancelAddingFiles();
        }

        private void dlgAddFile_Shown(object sender, System.EventArgs e)
        {

            RaiseAddFileDialogShown(sender, e);

        }

        private void dlgAddFile_StartAddingFiles(object sender, System.EventArgs e)
        {
            StartAddingFileThread();
        }

        /// <summary>
        /// Entry point of the worker. A ThreadAbortException from StopTestThreads is swallowed
        /// silently; other exceptions are logged and reported through ShowErrorReport on this
        /// thread.
        /// </summary>
        private void AddingFileThread()
        {
            GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "{0}Enter FileAdding Thread", Environment.NewLine));

            try
            {
                // Only the first name is passed, to seed the labels; the loop inside walks the
                // whole list.
                AddSelectedFiles(fileNames[0]);

            }

            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (Exception ex)
            {
                GlobalsMod.WriteIntoLog(Environment.NewLine + string.Format(CultureInfo.InvariantCulture,
                    "{0}{1}{2}{1}{1}", ex.Message, Environment.NewLine, ex.StackTrace));

                RaiseShowErrorReport("Loading Files Failed", ex);
            }

        }

        /// <summary>
        /// Walks fileNames and validates each non-empty name. It stops when every expected file has
        /// passed, when the last name has been processed, or when an abort is seen. After each
        /// file, i is compared with the list length: with 3 files, i reaches 4 after the third one,
        /// and the run stops and closes the dialog.
        /// </summary>
        private void AddSelectedFiles(string oneFile)
        {
            GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "{0}Enter AddSelectedFiles", Environment.NewLine));

            try
            {

                string fileName = null;
                bool allFilesAdded = false;

                // Applies the culture captured by the constructor to this thread.
                GlobalsMod.ApplyCurrentCulture(GlobalsMod.Culture.Name);

                int i = 1;

                // Snapshot used as the total in the Analyzed label, since filesToAdd itself drops
                // as files pass.
                int lastfile = this.filesToAdd;

                dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblFileNameValue, "Text", Path.GetFileName(oneFile));
                dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblCurrentFilePath, "Text", Path.GetDirectoryName(oneFile));


                dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblFileAddedCount, "Text",
                    string.Format(CultureInfo.InvariantCulture, "Added \'{0}\'\r\nScanned \'{1}\'", 0, this.filesToAdd));

                // Repeats the pass over the list while neither exit condition has been met.
                while (!allFilesAdded && GlobalsMod.m_StayInLoop)
                {
                    GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "{0}while (GlobalsMod.m_StayInLoop)", Environment.NewLine));

                    foreach (string item in fileNames)
                    {
                        fileName = item;

                        // Empty or null names are skipped without advancing i.
                        if (!string.IsNullOrEmpty(fileName) && !GlobalsMod.IsTestAborted)
                        {
                            // All expected files have passed, so the loop stops even if names
                            // remain.
                            if (this.filesToAdd == 0)
                            {
                                allFilesAdded = true;
                                break;
                            }

                            //  decouple the test framework from the calling ui framework.
                            xmlMgr = new XmlManager();

                            // A new validator for each file; the step delegates bind to this
                            // instance. The XmlManager assigned just above, through the property,
                            // now receives this file's commands.
                            mediaValidator = new MediaFileValidator(fileName, (int)GlobalsMod.TestForApp, FormatsNotSupported);

                            dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblFileNameValue, "Text", Path.GetFileName(fileName));

                            // Example: before the third of 5 files, the label reads Analyzed '2'
                            // out of '5'Files.
                            dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblFilesAnalyzedValue, "Text",
                                string.Format(CultureInfo.InvariantCulture, "Analyzed \'{0}\' out of \'{1}\'Files", i - 1, lastfile));

                            // The bar shows passes so far, against a maximum equal to the list
                            // length.
                            dlgAddFile.threadSafeSetter.SetCtrlProperty<int>(dlgAddFile.pbarAddFilePercentage, "Value", _FilesAdded);

                            dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblCurrentFilePath, "Text", Path.GetDirectoryName(fileName));
                            dlgAddFile.threadSafeSetter.SetCtrlProperty<string>(dlgAddFile.lblScanningPercent, "Text",
                                string.Format(CultureInfo.InvariantCulture, "Scanned \'{0}% \'", 0));

                            // Repaints the marquee through the dialog's thread; any error there is
                            // ignored so it cannot stop the scan.
                            if (this.dlgAddFile.pbxMarqueeProgress.InvokeRequired)
                            {

                                this.dlgAddFile.Invoke(new RefreshProgressHandler(
                                    delegate()
                                    {
                                        try
                                        {
                                            this.dlgAddFile.pbxMarqueeProgress.Refresh();
                                        }
                                        catch (Exception)
                                        { 
                                        
                                        }

                                    }));

                            }

                            // Once an abort is flagged, steps are skipped, though i still
                            // advances.
                            if (GlobalsMod.IsTestAborted == false)
                                this.RunScanSteps();

                            i += 1;
                            if (i > fileNames.Length)
                            {
                                GlobalsMod.m_StayInLoop = false;

                                GlobalsMod.WriteIntoLog("i > fileNames.Length");
                            }


                            // Stops on abort or after the last name. The dialog is closed through
                            // ParentControl on the UI thread with DialogResult OK, which returns
                            // ShowDialog in VerifyFile; failures while closing are ignored.
                            if (GlobalsMod.IsTestAborted == true || GlobalsMod.m_StayInLoop == false)
                            {

                                if (this.dlgAddFile.Created && this.dlgAddFile.InvokeRequired)
                                {
                                    try
                                    {
                                        GlobalsMod.ParentControl.Invoke(new CloseDialogHandler(
                                        delegate()
                                        {
                                            this.dlgAddFile.DialogResult = DialogResult.OK;

                                            this.dlgAddFile.Close();
                                        }));
                                    }
                                    catch (System.Exception)
                                    {

                                    }


                                }
                                break;

                            }

                        }
                    }

                }



            }
            catch (ThreadAbortException ex)
            {
                // Under the .NET Framework a caught ThreadAbortException is raised again at the
                // end of this block, so on abort the services cleanup below does not run and
                // AddingFileThread receives the exception.
                GlobalsMod.WriteIntoLog(Environment.NewLine + string.Format(CultureInfo.InvariantCulture,
                    "ThreadAbortException:{1}{0}{1}{2}{1}", ex.Message, Environment.NewLine, ex.StackTrace));
            }
            catch (Exception ex)
            {
                GlobalsMod.WriteIntoLog(Environment.NewLine + string.Format(CultureInfo.InvariantCulture,
                    "Exception:{1}{0}{1}{2}{1}", ex.Message, Environment.NewLine, ex.StackTrace));

                RaiseShowErrorReport("Loading Files Failed", ex);
            }

            try
            {
                // Same exchange as in VerifyFile, so whichever side gets there first disposes the
                // services.
                DSMediaInfoServices mediaInfoServices = Interlocked.Exchange(ref GlobalsMod.MediaInfoServices, null);
                if (mediaInfoServices != null)
                {
                    mediaInfoServices.Dispose();
                }
            }
            catch (Exception)
            {
            }



        }

        /// <summary>
        /// A Thread can be started only once; VerifyFile creates a new one for each run.
        /// </summary>
        private void StartAddingFileThread()
        {
            this.addFileThread.Start();
        }

        /// <summary>
        /// Routes a cancel through the command handler as "File abort", setting the same flags a
        /// script abort would.
        /// </summary>
        private void CancelAddingFiles()
        {
            GlobalsMod.WriteIntoLog("DLG_FileAddingCancel Level << 190 >>");
            xmlMgr_CommandCalled(this, new CommandEventArgs("File abort"));

        }

        #endregion

        #endregion

        #endregion

        /// <summary>
        /// Delegates used to marshal work onto the dialog's thread with Control.Invoke.
        /// </summary>
        private delegate void CloseDialogHandler();

        private delegate void MediaModeHandler(MediaTestMode test_Mode);

        /// <summary>
        /// Signature that each scan step method on MediaFileValidator must match: no parameters and
        /// an int result for ProcessCase.
        /// </summary>
        private delegate int ScanStepHandler();

        private delegate void RefreshProgressHandler();
    }
}
