/*
 * Shows a modal dialog for a media file test: a localized note with embedded hidden-URL links, the
 * file's path and name, a solution link, and Retry, Continue, Abort and Help buttons. The solution
 * link's text chooses the fix: play the file, start the service_q service through a helper
 * executable, run a bundled installer from the Setup folder, or offer a download through
 * FileDownloadForm and DownloadProgressForm. Retry, the DAP installer branch and RunExeFromPath
 * run FileTestEngine.DetectMediaDecoders again and read GlobalsMod decoder flags to decide whether
 * Continue may close with OK. State is shared mostly through GlobalsMod and through g_process,
 * which the link handler creates before RunExeFromPath uses it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Management;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using ErrorReporter;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using DSLinkRichTextbox;
using MessageCatalog;

namespace TestEngine
{
    /// <summary>
    /// A designer-backed form. Control fields are exposed as properties whose setters rewire event
    /// handlers, so the assignments in InitializeComponent are what hook up the Click,
    /// CheckStateChanged and LinkClicked handlers.
    /// </summary>
    [DesignerGenerated()]
    public class MoreInfoForm : Form
    {
        /// <summary>
        /// Rich edit character-format bits. CFM_LINK goes in the mask so the control reads only the
        /// link bit, and CFE_LINK in the effects turns that bit on. Passing 0 as effects with the
        /// same mask clears the link.
        /// </summary>
        private const uint CFM_LINK = 0x20;
        private const uint CFE_LINK = 0x20;
        /// <summary>
        /// wParam for EM_SETCHARFORMAT that limits the format change to the current selection
        /// rather than the whole control.
        /// </summary>
        private const int SCF_SELECTION = 1;
        /// <summary>
        /// Message id sent through NativeMethods.SendMessage in UpdateSelectionLink.
        /// </summary>
        private const int EM_SETCHARFORMAT = 0x444;

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Created anew on each solution-link click. RunExeFromPath needs it to exist already, and
        /// lnklblSolution_LinkClicked creates it before its call.
        /// </summary>
        private Process g_process;

        /// <summary>
        /// Handlers are attached first. The culture is applied before InitializeComponent, so any
        /// culture it sets is in effect while ApplyResources loads localized text and layout.
        /// </summary>
        public MoreInfoForm()
        {
            KeyDown += new KeyEventHandler(MoreInfoForm_KeyDown);
            Load += new EventHandler(MoreInfoForm_Load);
            GlobalsMod.ApplyCurrentCulture(GlobalsMod.Culture.Name);
            InitializeComponent();
            // The setter helper gets this form only after its controls exist.
            ThreadSafeSetter = new ThreadSafePropertySetter(this);
        }

        protected override void Dispose(bool disposing)
        {
            // Owned components are released only on an explicit dispose. base.Dispose tears down
            // the window and its child controls.
            if (disposing && components is not null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. Controls are created, filled from the form's resource file by name, and
        /// nested into panels: Retry, Continue and Abort sit in columns 0, 1 and 2, and Help has
        /// its own table. AcceptButton and CancelButton both point to btnContinue, so Enter and Esc
        /// both reach its handler. KeyPreview lets the form see F1 before the focused control does.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(MoreInfoForm));
            lblPathValue = new TextBox();
            lblReasonToShow = new Label();
            lblMoreInfo = new Label();
            rtbxMoreInfoNote = new DSLinkRichTextBox();
            btnContinue = new Button();
            btnAbort = new Button();
            btnRetry = new Button();
            btnHelp = new Button();
            tblLayoutPnlForButtons = new TableLayoutPanel();
            pnlBtnLable = new Panel();
            tblLayoutPnlHelpButton = new TableLayoutPanel();
            cbxDoNotShow = new CheckBox();
            pnlCheckbox = new Panel();
            pnlLinkContainer = new Panel();
            lnklblSolution = new LinkLabel();
            lblPath = new Label();
            lblFileName = new Label();
            lblFileNameValue = new Label();
            tblLayoutPnlForButtons.SuspendLayout();
            pnlBtnLable.SuspendLayout();
            tblLayoutPnlHelpButton.SuspendLayout();
            pnlCheckbox.SuspendLayout();
            pnlLinkContainer.SuspendLayout();
            SuspendLayout();
            // 
            // lblPathValue
            // 
            lblPathValue.BackColor = SystemColors.Control;
            lblPathValue.BorderStyle = BorderStyle.None;
            resources.ApplyResources(lblPathValue, "lblPathValue");
            lblPathValue.Name = "lblPathValue";
            lblPathValue.ReadOnly = true;
            // 
            // lblReasonToShow
            // 
            resources.ApplyResources(lblReasonToShow, "lblReasonToShow");
            lblReasonToShow.Name = "lblReasonToShow";
            // 
            // lblMoreInfo
            // 
            resources.ApplyResources(lblMoreInfo, "lblMoreInfo");
            lblMoreInfo.Name = "lblMoreInfo";
            // 
            // rtbxMoreInfoNote
            // 
            resources.ApplyResources(rtbxMoreInfoNote, "rtbxMoreInfoNote");
            rtbxMoreInfoNote.BackColor = SystemColors.Control;
            rtbxMoreInfoNote.BorderStyle = BorderStyle.FixedSingle;
            rtbxMoreInfoNote.Name = "rtbxMoreInfoNote";
            rtbxMoreInfoNote.ReadOnly = true;
            // 
            // btnContinue
            // 
            this.btnContinue.DialogResult = DialogResult.Cancel;
            resources.ApplyResources(this.btnContinue, "btnContinue");
            this.btnContinue.Name = "btnContinue";
            // 
            // btnAbort
            // 
            this.btnAbort.DialogResult = DialogResult.Cancel;
            resources.ApplyResources(this.btnAbort, "btnAbort");
            this.btnAbort.Name = "btnAbort";
            // 
            // btnRetry
            // 
            resources.ApplyResources(this.btnRetry, "btnRetry");
            this.btnRetry.Name = "btnRetry";
            // 
            // btnHelp
            // 
            resources.ApplyResources(this.btnHelp, "btnHelp");
            this.btnHelp.Name = "btnHelp";
            // 
            // tblLayoutPnlForButtons
            // 
            resources.ApplyResources(this.tblLayoutPnlForButtons, "tblLayoutPnlForButtons");
            this.tblLayoutPnlForButtons.Controls.Add(this.btnAbort, 2, 0);
            this.tblLayoutPnlForButtons.Controls.Add(this.btnContinue, 1, 0);
            this.tblLayoutPnlForButtons.Controls.Add(this.btnRetry, 0, 0);
            this.tblLayoutPnlForButtons.Name = "tblLayoutPnlForButtons";
            // 
            // pnlBtnLable
            // 
            this.pnlBtnLable.BackColor = Color.Transparent;
            this.pnlBtnLable.Controls.Add(tblLayoutPnlHelpButton);
            this.pnlBtnLable.Controls.Add(this.tblLayoutPnlForButtons);
            resources.ApplyResources(this.pnlBtnLable, "pnlBtnLable");
            this.pnlBtnLable.Name = "pnlBtnLable";
            // 
            // tblLayoutPnlHelpButton
            // 
            resources.ApplyResources(tblLayoutPnlHelpButton, "tblLayoutPnlHelpButton");
            tblLayoutPnlHelpButton.Controls.Add(this.btnHelp, 0, 0);
            tblLayoutPnlHelpButton.Name = "tblLayoutPnlHelpButton";
            // 
            // cbxDoNotShow
            // 
            resources.ApplyResources(cbxDoNotShow, "cbxDoNotShow");
            cbxDoNotShow.Name = "cbxDoNotShow";
            cbxDoNotShow.UseVisualStyleBackColor = true;
            // 
            // pnlCheckbox
            // 
            pnlCheckbox.Controls.Add(cbxDoNotShow);
            resources.ApplyResources(pnlCheckbox, "pnlCheckbox");
            pnlCheckbox.Name = "pnlCheckbox";
            // 
            // pnlLinkContainer
            // 
            pnlLinkContainer.Controls.Add(lnklblSolution);
            resources.ApplyResources(pnlLinkContainer, "pnlLinkContainer");
            pnlLinkContainer.Name = "pnlLinkContainer";
            // 
            // lnklblSolution
            // 
            lnklblSolution.ActiveLinkColor = SystemColors.HotTrack;
            resources.ApplyResources(lnklblSolution, "lnklblSolution");
            lnklblSolution.ForeColor = SystemColors.ControlText;
            lnklblSolution.LinkBehavior = LinkBehavior.AlwaysUnderline;
            lnklblSolution.LinkColor = SystemColors.HotTrack;
            lnklblSolution.Name = "lnklblSolution";
            lnklblSolution.TabStop = true;
            // 
            // lblPath
            // 
            resources.ApplyResources(lblPath, "lblPath");
            lblPath.Name = "lblPath";
            // 
            // lblFileName
            // 
            resources.ApplyResources(lblFileName, "lblFileName");
            lblFileName.Name = "lblFileName";
            // 
            // lblFileNameValue
            // 
            lblFileNameValue.AutoEllipsis = true;
            resources.ApplyResources(lblFileNameValue, "lblFileNameValue");
            lblFileNameValue.Name = "lblFileNameValue";
            // 
            // MoreInfoForm
            // 
            AcceptButton = this.btnContinue;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            CancelButton = this.btnContinue;
            Controls.Add(pnlLinkContainer);
            Controls.Add(lblFileNameValue);
            Controls.Add(lblFileName);
            Controls.Add(lblPath);
            Controls.Add(lblPathValue);
            Controls.Add(this.pnlBtnLable);
            Controls.Add(lblReasonToShow);
            Controls.Add(pnlCheckbox);
            Controls.Add(lblMoreInfo);
            Controls.Add(rtbxMoreInfoNote);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "MoreInfoForm";
            ShowIcon = false;
            ShowInTaskbar = false;
            tblLayoutPnlForButtons.ResumeLayout(false);
            tblLayoutPnlForButtons.PerformLayout();
            pnlBtnLable.ResumeLayout(false);
            tblLayoutPnlHelpButton.ResumeLayout(false);
            pnlCheckbox.ResumeLayout(false);
            pnlCheckbox.PerformLayout();
            pnlLinkContainer.ResumeLayout(false);
            pnlLinkContainer.PerformLayout();
            ResumeLayout(false);
            PerformLayout();

        }

        /// <summary>
        /// Controls with no handlers are plain auto-properties. The event-bearing controls below
        /// use a backing field and a setter that does the wiring.
        /// </summary>
        internal virtual Label lblMoreInfo { get; set; }
        internal virtual Label lblReasonToShow { get; set; }
        /// <summary>
        /// Setting this property moves btnContinue_Click from the old button to the new one.
        /// Setting it to null only removes the handler. Synchronized locks the form instance for
        /// the duration of the set.
        /// </summary>
        internal virtual Button btnContinue
        {
            get
            {
                return _btnContinue;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // The delegate is built once so the same instance is both removed and added.
                // Removing a delegate that was never attached does nothing.
                EventHandler EventHandler = btnContinue_Click;
                if (_btnContinue is not null)
                {
                    _btnContinue.Click -= EventHandler;
                }

                _btnContinue = value;
                if (_btnContinue is not null)
                {
                    _btnContinue.Click += EventHandler;
                }
            }
        }

        private Button _btnContinue;
        /// <summary>
        /// Same rewiring pattern, for btnAbort_Click.
        /// </summary>
        internal virtual Button btnAbort
        {
            get
            {
                return _btnAbort;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler EventHandler = btnAbort_Click;
                if (_btnAbort is not null)
                {
                    _btnAbort.Click -= EventHandler;
                }

                _btnAbort = value;
                if (_btnAbort is not null)
                {
                    _btnAbort.Click += EventHandler;
                }
            }
        }

        private Button _btnAbort;
        /// <summary>
        /// Same rewiring pattern, for btnRetry_Click.
        /// </summary>
        internal virtual Button btnRetry
        {
            get
            {
                return _btnRetry;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler EventHandler = btnRetry_Click;
                if (_btnRetry is not null)
                {
                    _btnRetry.Click -= EventHandler;
                }

                _btnRetry = value;
                if (_btnRetry is not null)
                {
                    _btnRetry.Click += EventHandler;
                }
            }
        }

        private Button _btnRetry;
        /// <summary>
        /// Same rewiring pattern, for btnHelp_Click.
        /// </summary>
        internal virtual Button btnHelp
        {
            get
            {
                return _btnHelp;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler EventHandler = btnHelp_Click;
                if (_btnHelp is not null)
                {
                    _btnHelp.Click -= EventHandler;
                }

                _btnHelp = value;
                if (_btnHelp is not null)
                {
                    _btnHelp.Click += EventHandler;
                }
            }
        }

        private Button _btnHelp;
        internal virtual TableLayoutPanel tblLayoutPnlForButtons { get; set; }
        internal virtual Panel pnlBtnLable { get; set; }
        /// <summary>
        /// Same rewiring pattern, but on CheckStateChanged for cbxDoNotShow_CheckStateChanged.
        /// </summary>
        internal virtual CheckBox cbxDoNotShow
        {
            get
            {
                return _cbxDoNotShow;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler EventHandler = cbxDoNotShow_CheckStateChanged;
                if (_cbxDoNotShow is not null)
                {
                    _cbxDoNotShow.CheckStateChanged -= EventHandler;
                }

                _cbxDoNotShow = value;
                if (_cbxDoNotShow is not null)
                {
                    _cbxDoNotShow.CheckStateChanged += EventHandler;
                }
            }
        }

        private CheckBox _cbxDoNotShow;
        internal virtual TextBox lblPathValue { get; set; }
        internal virtual TableLayoutPanel tblLayoutPnlHelpButton { get; set; }
        /// <summary>
        /// Same rewiring pattern on the rich text box's LinkClicked event, which delivers link text
        /// to rtbxMoreInfoNote_LinkClicked.
        /// </summary>
        internal virtual DSLinkRichTextBox rtbxMoreInfoNote
        {
            get
            {
                return _rtbxMoreInfoNote;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                LinkClickedEventHandler LinkClickedEventHandler = rtbxMoreInfoNote_LinkClicked;
                if (_rtbxMoreInfoNote is not null)
                {
                    _rtbxMoreInfoNote.LinkClicked -= LinkClickedEventHandler;
                }

                _rtbxMoreInfoNote = value;
                if (_rtbxMoreInfoNote is not null)
                {
                    _rtbxMoreInfoNote.LinkClicked += LinkClickedEventHandler;
                }
            }
        }

        private DSLinkRichTextBox _rtbxMoreInfoNote;
        internal virtual Panel pnlCheckbox { get; set; }
        internal virtual Panel pnlLinkContainer { get; set; }
        /// <summary>
        /// Same rewiring pattern on the link label, whose click runs the solution dispatch in
        /// lnklblSolution_LinkClicked.
        /// </summary>
        internal virtual LinkLabel lnklblSolution
        {
            get
            {
                return _lnklblSolution;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                LinkLabelLinkClickedEventHandler LinkLabelLinkClickedEventHandler = lnklblSolution_LinkClicked;
                if (_lnklblSolution is not null)
                {
                    _lnklblSolution.LinkClicked -= LinkLabelLinkClickedEventHandler;
                }

                _lnklblSolution = value;
                if (_lnklblSolution is not null)
                {
                    _lnklblSolution.LinkClicked += LinkLabelLinkClickedEventHandler;
                }
            }
        }

        private LinkLabel _lnklblSolution;
        internal virtual Label lblPath { get; set; }
        internal virtual Label lblFileName { get; set; }
        internal virtual Label lblFileNameValue { get; set; }
        /// <summary>
        /// Set in the constructor, with this form as its target.
        /// </summary>
        public ThreadSafePropertySetter ThreadSafeSetter { get; set; }

        /// <summary>
        /// Raised by cbxDoNotShow_CheckStateChanged with the inverse of the check state as text and
        /// the last error code.
        /// </summary>
        public event EventHandler<DoNotShowCheckBoxEventArgs> DoNotShowCheckedChanged;

        /// <summary>
        /// Raised by the Help button and by F1. The subscriber decides how help is shown.
        /// </summary>
        public event EventHandler<EventArgs> ShowAppHelp;

        /// <summary>
        /// Inserts text followed by a hidden '#' plus hyperlink at position, then marks the whole
        /// span as a link. The visible text becomes clickable, and LinkClicked's LinkText carries
        /// the URL after '#'. Empty text does nothing, an empty hyperlink returns without
        /// inserting, and a position outside 0..Text.Length throws.
        /// </summary>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
        public void InsertLink(string text, string hyperlink, int position)
        {
            if (!string.IsNullOrEmpty(text))
            {
                if (string.IsNullOrEmpty(hyperlink))
                {
                    return;
                }

                if (position < 0 || position > rtbxMoreInfoNote.Text.Length)
                {
                    throw new ArgumentOutOfRangeException("Could not insert the link. This may be caused by incorrect stream index.");
                }

                rtbxMoreInfoNote.SelectionStart = position;
                // In RTF, \v starts hidden text and \v0 ends it, so only text is visible. The '#'
                // is the separator that rtbxMoreInfoNote_LinkClicked splits on.
                rtbxMoreInfoNote.SelectedRtf = @"{\rtf1\ansi " + text + @"\v #" + hyperlink + @"\v0}";
                // The span length counts the text, the '#' and the hyperlink. For example, text of
                // 4 chars and a hyperlink of 20 chars at position 10 selects 25 chars, 10 through
                // 34.
                rtbxMoreInfoNote.Select(position, text.Length + hyperlink.Length + 1);
                SetSelectionLink(true);
                // Collapses the selection to the end of the inserted span (35 in that example), so
                // later typing or formatting is not linked.
                rtbxMoreInfoNote.Select(position + text.Length + hyperlink.Length + 1, 0);
            }
        }

        /// <summary>
        /// Turns the link effect on or off for the current selection only. The mask limits the
        /// change to the link bit, so other formatting stays as it is.
        /// </summary>
        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
        public void SetSelectionLink(bool link)
        {
            uint dwEffects = 0;
            if (link)
            {
                dwEffects = CFE_LINK;
            }

            UpdateSelectionLink(CFM_LINK, dwEffects);
        }

        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags = System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
        private void UpdateSelectionLink(uint dwMask, uint dwEffects)
        {
            var cf = new CharFormat();
            // Size must hold the marshalled struct size so the control knows which
            // character-format layout it receives.
            cf.Size = (uint)Marshal.SizeOf(cf);
            cf.Mask = dwMask;
            cf.Effects = dwEffects;
            IntPtr wpar = new IntPtr(SCF_SELECTION);
            IntPtr lpar;
            // The struct is copied into unmanaged memory because SendMessage takes a pointer. The
            // buffer is freed after the synchronous send returns.
            lpar = Marshal.AllocCoTaskMem(Marshal.SizeOf(cf));
            Marshal.StructureToPtr(cf, lpar, false);
            NativeMethods.SendMessage(rtbxMoreInfoNote.Handle, EM_SETCHARFORMAT, wpar, lpar);
            Marshal.FreeCoTaskMem(lpar);
        }

        /// <summary>
        /// Continue, Enter and Esc all end here with DialogResult OK.
        /// </summary>
        private void btnContinue_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Detects decoders again, then acts only while Continue shows its plain text. The solution
        /// link's text tells which product's requirement to check. If no branch closes the form,
        /// the dialog stays open.
        /// </summary>
        private void btnRetry_Click(object sender, EventArgs e)
        {
            FileTestEngine.DetectMediaDecoders();
            if (string.Compare(btnContinue.Text, Messages.Continue, true, CultureInfo.InvariantCulture) == 0)
            {
                if (string.Compare(lnklblSolution.Text, string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, "DAP"), true, CultureInfo.InvariantCulture) == 0)
                {
                    if (GlobalsMod.HasMpeg12Decoder)
                    {
                        btnContinue.Text = Messages.Continue;
                        DialogResult = DialogResult.OK;
                        Close();
                    }
                }
                else if (string.Compare(lnklblSolution.Text, string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, "DMCP"), true, CultureInfo.InvariantCulture) == 0)
                {
                    // & binds tighter than |, so this reads as Mpegable OR (Amr AND Mpeg4Audio AND
                    // Mpeg4Video). The non-short-circuit operators read every flag.
                    if (GlobalsMod.HasMpegableDecoder | GlobalsMod.HasAmrDecoder & GlobalsMod.HasMpeg4AudioDecoder & GlobalsMod.HasMpeg4VideoDecoder)
                    {
                        btnContinue.Text = Messages.Continue;
                        DialogResult = DialogResult.OK;
                        Close();
                    }
                }
                else if (string.Compare(lnklblSolution.Text, Messages.DwnldAppLinkText1, true, CultureInfo.InvariantCulture) == 0)
                {
                    if (GlobalsMod.IsFileRenders(GlobalsMod.FilePath) != 0)
                    {
                        btnContinue.Text = Messages.Continue;
                    }
                    DialogResult = DialogResult.OK;
                    Close();
                }
            }
            else if (string.Compare(btnRetry.Text, Messages.Retry, true, CultureInfo.InvariantCulture) == 0)
            {
                DialogResult = DialogResult.Ignore;
                Close();
            }
        }

        private void btnAbort_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            ShowAppHelp?.Invoke(this, new EventArgs());
        }

        /// <summary>
        /// The first argument is the text of the inverse check state: checking the box sends
        /// "False", clearing it sends "True". The second argument is LastError's integer value as
        /// text.
        /// </summary>
        private void cbxDoNotShow_CheckStateChanged(object sender, EventArgs e)
        {
            if (cbxDoNotShow.CheckState == CheckState.Checked)
            {
                DoNotShowCheckedChanged?.Invoke(this, new DoNotShowCheckBoxEventArgs(false.ToString(), Conversions.ToString((int)GlobalsMod.LastError)));
            }
            else
            {
                DoNotShowCheckedChanged?.Invoke(this, new DoNotShowCheckBoxEventArgs(true.ToString(), Conversions.ToString((int)GlobalsMod.LastError)));
            }
        }

        /// <summary>
        /// Fires whichever control has focus, because KeyPreview is set.
        /// </summary>
        private void MoreInfoForm_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F1)
            {
                ShowAppHelp?.Invoke(this, new EventArgs());
            }
        }

        private void MoreInfoForm_Load(object sender, EventArgs e)
        {
            // When the vertical DPI scale is above 1, the link label moves up one pixel.
            if (GlobalsMod.DpiScaleY > 1d)
            {
                lnklblSolution.Location = new Point(lnklblSolution.Location.X, lnklblSolution.Location.Y - 1);
            }

            // Runs on Load, so it works on whatever note text is present when the form first
            // shows.
            InsertHelpLinks();
        }

        private void InsertHelpLinks()
        {
            // Re-enters itself on the UI thread when called from another thread, since the rich
            // text box may only be touched there.
            if (InvokeRequired)
            {
                Invoke(new MethodInvoker(InsertHelpLinks));
            }
            else
            {
                // This default is replaced in each branch that uses it.
                string link = "https://www.support.example/";
                // A DMCP help link is added only when the note mentions DMCP and the app under
                // test is a different product.
                if (rtbxMoreInfoNote.Text.Contains(Messages.DMCP) && GlobalsMod.TestForApp != TestEngine.ProductName.DMCP)
                {
                    // The culture name picks a localized page. Unknown cultures get the en-US
                    // page.
                    switch (GlobalsMod.Culture.Name)
                    {
                        case "en-US":
                            link = "https://www.support.example/en-us/dmcp";
                            break;
                        case "de-DE":
                            link = "https://www.support.example/de-de/dmcp";
                            break;
                        case "fr-FR":
                            link = "https://www.support.example/fr-fr/dmcp";
                            break;
                        case "es-ES":
                            link = "https://www.support.example/es-es/dmcp";
                            break;
                        case "it-IT":
                            link = "https://www.support.example/it-it/dmcp";
                            break;
                        case "ja-JP":
                            link = "https://www.support.example/ja-jp/dmcp";
                            break;
                        case "zh-CN":
                            link = "https://www.support.example/zh-cn/dmcp";
                            break;
                        case "zh-TW":
                            link = "https://www.support.example/zh-tw/dmcp";
                            break;
                        default:
                            link = "https://www.support.example/en-us/dmcp";
                            break;
                    }

                    // Find returns the first occurrence, so only that occurrence is linked. This
                    // calls the rich text box's own InsertLink, not this form's.
                    rtbxMoreInfoNote.InsertLink(Messages.DMCP, link, rtbxMoreInfoNote.Find(Messages.DMCP));
                }

                // A case-sensitive literal check that runs independently of the DMCP block. Find
                // here runs after that block's insertion, so its position already accounts for any
                // text added there.
                if (rtbxMoreInfoNote.Text.Contains("decoder"))
                {
                    switch (GlobalsMod.Culture.Name)
                    {
                        case "en-US":
                            link = "https://www.support.example/en-us/decoder";
                            break;
                        case "de-DE":
                            link = "https://www.support.example/de-de/decoder";
                            break;
                        case "fr-FR":
                            link = "https://www.support.example/fr-fr/decoder";
                            break;
                        case "es-ES":
                            link = "https://www.support.example/es-es/decoder";
                            break;
                        case "it-IT":
                            link = "https://www.support.example/it-it/decoder";
                            break;
                        case "ja-JP":
                            link = "https://www.support.example/ja-jp/decoder";
                            break;
                        case "zh-CN":
                            link = "https://www.support.example/zh-cn/decoder";
                            break;
                        case "zh-TW":
                            link = "https://www.support.example/zh-tw/decoder";
                            break;
                        default:
                            link = "https://www.support.example/en-us/decoder";
                            break;
                    }

                    rtbxMoreInfoNote.InsertLink("decoder", link, rtbxMoreInfoNote.Find("decoder"));
                }
            }
        }

        /// <summary>
        /// Relies on the format InsertLink writes: the part after the first '#' is the URL. A link
        /// text with no '#' makes the index throw while url is still empty, so only the log entry
        /// happens. If the URL fails to open, it is passed to a browser executable before logging.
        /// </summary>
        private void rtbxMoreInfoNote_LinkClicked(object sender, LinkClickedEventArgs e)
        {
            string url = string.Empty;
            try
            {
                url = e.LinkText.Split('#')[1];
                Process.Start(url);
            }
            catch (Exception ex)
            {
                if (!string.IsNullOrEmpty(url))
                {
                    Process.Start("iexplore.exe", url);
                }

                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "Exception: {0}{1}Stack trace: {2}{3}", ex.Message, Constants.vbNewLine, ex.StackTrace, Constants.vbNewLine));
            }
        }

        /// <summary>
        /// Reads the WMI Win32_Service State for serviceName on machineName through a path such as
        /// \\HOST\root\cimv2:Win32_Service.Name="service_q". Returns 1 when the service is running
        /// and 2 for any other state or when the query throws. The null branch also returns 1.
        /// </summary>
        private static int QueryServiceByHardcodedLocation(string machineName, string serviceName)
        {
            int returnValue;
            System.Management.ManagementObject mo = new System.Management.ManagementObject(@"\\" + machineName + @"\root\cimv2:Win32_Service.Name=""" + serviceName + "\"");
            try
            {
                if (mo is not null)
                {
                    if (Conversions.ToString(mo["State"]) == "Running")
                    {
                        GlobalsMod.WriteIntoLog("MoreInfoForm::QueryServiceByHardcodedLocation() - Service is running.");
                        returnValue = 1;
                    }
                    else
                    {
                        returnValue = 2;
                    }
                }
                else
                {
                    GlobalsMod.WriteIntoLog("MoreInfoForm::QueryServiceByHardcodedLocation() - Service object is not available.");
                    returnValue = 1;
                }
            }
            catch (Exception ex)
            {
                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "Exception: {0}{1}Stack trace: {2}{3}", ex.Message, Constants.vbNewLine, ex.StackTrace, Constants.vbNewLine));
                returnValue = 2;
            }
            finally
            {
                // The object is disposed on every path, including the exception path.
                if (mo is not null)
                {
                    mo.Dispose();
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Starts the helper executable from the startup folder with arguments "0|service_q", waits
        /// up to 2 s for it, sleeps 2 s more, then queries the service. A state of 2 shows a
        /// localized start-error message naming the app. If the helper is absent, only the cursor
        /// is reset. returnValue keeps its initial 0; the link handler queries the service itself.
        /// </summary>
        private int StartVerifierService()
        {
            int returnValue = default;
            Process buildVerifierCommLyr;
            try
            {
                // The wait cursor is reset on every path below, including both catch blocks.
                Cursor = Cursors.WaitCursor;
                var si = new ProcessStartInfo();
                si.Arguments = Conversions.ToString(Convert.ToInt32(0, CultureInfo.InvariantCulture)) + @"|" + "service_q";
                si.FileName = Path.Combine(Application.StartupPath, @"Build_Verifier_COM.exe");
                if (File.Exists(si.FileName))
                {
                    si.CreateNoWindow = true;
                    si.UseShellExecute = true;
                    si.WindowStyle = ProcessWindowStyle.Hidden;
                    buildVerifierCommLyr = Process.Start(si);
                    buildVerifierCommLyr.WaitForExit(2000);
                    this.Cursor = Cursors.Default;
                    Thread.Sleep(2000);
                    if (QueryServiceByHardcodedLocation(Environment.MachineName, @"service_q") == 2)
                    {
                        using (var messageForm = new MessageForm())
                        {
                            messageForm.lblMessage.Text = string.Format(CultureInfo.CurrentCulture, Messages.GeneralStartSrvcErr, GetApplicationName);
                            messageForm.ShowDialog(this);
                        }
                    }
                    else
                    {
                        GlobalsMod.WriteIntoLog("MoreInfoForm::StartVerifierService() - Service confirmed to be started.");
                    }
                }
                else
                {
                    this.Cursor = Cursors.Default;
                }
            }
            catch (System.ComponentModel.Win32Exception ex)
            {
                GlobalsMod.WriteIntoLog(ex.ToString());
                StopVerifierService();
                this.Cursor = Cursors.Default;
                pnlLinkContainer.Visible = true;
                btnContinue.Text = Messages.ShowHelp;
            }
            catch (Exception ex2)
            {
                StopVerifierService();
                GlobalsMod.WriteIntoLog("Unknown error while starting the service.");
                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "Exception: {0}{1}Stack trace: {2}{3}", ex2.Message, Constants.vbNewLine, ex2.StackTrace, Constants.vbNewLine));
                this.Cursor = Cursors.Default;
                pnlLinkContainer.Visible = true;
            }

            return returnValue;
        }

        /// <summary>
        /// Runs the same helper with the same arguments, but without the shell, so its output can
        /// be redirected. It reads stdout to the end and then waits for exit. Returns true once
        /// that completes, and false when the helper is missing or anything throws.
        /// </summary>
        private bool StopVerifierService()
        {
            bool funcReturn = default;
            try
            {
                var si = new ProcessStartInfo();
                si.Arguments = Conversions.ToString(Convert.ToInt32(0, CultureInfo.InvariantCulture)) + @"|" + "service_q";
                si.FileName = Path.Combine(Application.StartupPath, @"Build_Verifier_COM.exe");
                if (File.Exists(si.FileName))
                {
                    si.CreateNoWindow = true;
                    si.WindowStyle = ProcessWindowStyle.Hidden;
                    si.UseShellExecute = false;
                    si.RedirectStandardInput = true;
                    si.RedirectStandardError = true;
                    si.RedirectStandardOutput = true;
                    using (Process process = System.Diagnostics.Process.Start(si))
                    {
                        // Reading output before WaitForExit keeps the child from blocking on a
                        // full output pipe. The text itself is not used.
                        string output = process.StandardOutput.ReadToEnd();
                        process.WaitForExit();
                    }

                    funcReturn = true;
                }
            }
            catch (Exception ex)
            {
                GlobalsMod.WriteIntoLog("Post service heal error, An exception has been caught with the following message..." + ex.ToString());
                funcReturn = false;
            }

            return funcReturn;
        }

        /// <summary>
        /// Gets the name of the application under test, or an empty string for an unknown product.
        /// </summary>
        public static string GetApplicationName
        {
            get
            {
                // The result serves as the caption for download dialogs and message boxes and as
                // the argument of GeneralStartSrvcErr.
                switch (GlobalsMod.TestForApp)
                {
                    case TestEngine.ProductName.DAP:
                        {
                            return Messages.DAP;
                        }

                    case TestEngine.ProductName.DMCP:
                        {
                            return Messages.DMCP;
                        }

                    case TestEngine.ProductName.TELVOZO:
                        {
                            return Messages.TELVOZO;
                        }

                    case TestEngine.ProductName.DMC:
                        {
                            return Messages.DMC;
                        }

                    case TestEngine.ProductName.MSR:
                        {
                            return Messages.MSR;
                        }

                    default:
                        {
                            return string.Empty;
                        }
                }
            }
        }

        /// <summary>
        /// Handles the case where the user chose saving over running. It copies the local installer
        /// at linkToDownload to the chosen FileToSave, reports success, then opens Explorer with
        /// that file selected. When RunAfterDownload is true, it only logs and closes this form.
        /// </summary>
        private void DownloadToFile(string caption, string linkToDownload, FileDownloadForm fDialog)
        {
            if (Conversions.ToBoolean(Operators.NotObject(fDialog.RunAfterDownload)))
            {
                GlobalsMod.WriteIntoLog("File download successful ");
                GlobalsMod.WriteIntoLog("linkToDownload: " + linkToDownload);
                GlobalsMod.WriteIntoLog(Conversions.ToString(Operators.ConcatenateObject("linkToDownload: ", fDialog.FileToSave)));
                try
                {
                    // An IOException, for example an existing target, is retried with overwrite
                    // only if the target exists; otherwise execution still continues to the
                    // message below. Any other failure is logged and ends the method before any
                    // message.
                    File.Copy(linkToDownload, Conversions.ToString(fDialog.FileToSave));
                }
                catch (IOException ex3)
                {
                    if (File.Exists(Conversions.ToString(fDialog.FileToSave)))
                    {
                        File.Copy(linkToDownload, Conversions.ToString(fDialog.FileToSave), true);
                    }
                }
                catch (Exception ex4)
                {
                    GlobalsMod.WriteIntoLog("File download, File copy error: " + ex4.ToString());
                    return;
                }

                MessageBox.Show(this, string.Format(CultureInfo.InvariantCulture, Messages.DownloadSuccess, "DMCP", fDialog.FileToSave, Constants.vbNewLine), caption, MessageBoxButtons.OK, MessageBoxIcon.Information);

                Process proc = null;
                try
                {
                    // The arguments become /select,"<path>", which opens the folder with the file
                    // highlighted. A failed launch is ignored, and only the Process object is
                    // disposed.
                    var procInfo = new ProcessStartInfo("explorer.exe", string.Format(CultureInfo.InvariantCulture, "/select,\"{0}\"", fDialog.FileToSave));
                    proc = new Process();
                    proc.StartInfo = procInfo;
                    proc.Start();
                }
                catch (Exception ex)
                {
                }
                finally
                {
                    proc?.Dispose();
                }
            }
            else
            {
                GlobalsMod.WriteIntoLog("MoreInfoForm::EVENT lnklblSolution_LinkClicked() - the download file checkbox is clicked ");
                this.Close();
            }
        }

        /// <summary>
        /// Needs g_process already created by lnklblSolution_LinkClicked. A missing file opens the
        /// download offer and returns false. Otherwise the file runs through the shell and the
        /// method waits. Exit 0 re-detects decoders and, if the DMCP decoder set is present, shows
        /// Continue or Show Help depending on whether the tested file renders. A negative exit
        /// throws SetupException; a positive nonzero exit returns true with no change.
        /// </summary>
        private bool RunExeFromPath(string filepath)
        {
            try
            {
                if (!File.Exists(filepath))
                {
                    DownloadInformation("DMCP", "File not found or corrupt.", ref filepath);
                    return false;
                }

                g_process.StartInfo.FileName = filepath;
                g_process.StartInfo.UseShellExecute = true;
                g_process.Start();
                g_process.WaitForExit();
                if (g_process.ExitCode == 0)
                {
                    FileTestEngine.DetectMediaDecoders();
                    // Same decoder test as in btnRetry_Click.
                    if (GlobalsMod.HasMpegableDecoder | GlobalsMod.HasAmrDecoder & GlobalsMod.HasMpeg4AudioDecoder & GlobalsMod.HasMpeg4VideoDecoder)
                    {
                        // The full path is rebuilt from the two labels. A negative render result
                        // means the file still does not play.
                        if (GlobalsMod.IsFileRenders(Path.Combine(this.lblPathValue.Text, this.lblFileNameValue.Text)) < 0)
                        {
                            btnContinue.Text = Messages.ShowHelp;
                            btnContinue.Focus();
                        }
                        else
                        {
                            btnContinue.Text = Messages.Continue;
                            btnContinue.Focus();
                        }
                    }
                }
                else if (g_process.ExitCode < 0)
                {
                    throw new SetupException("The called executable failed.");
                }
            }
            catch (FileNotFoundException ex)
            {
                throw new SetupException("The file was not found or is corrupt.");
            }
            catch (SetupException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new SetupException("An unknown error occurred.");
            }

            return true;
        }

        /// <summary>
        /// Fills the shared DownloadItem with the name, the searchLocation text in Extension, and
        /// the install directory from TEMP. It then runs the choose-target dialog and the progress
        /// dialog. Returns true only when the file was saved rather than run and Explorer opened
        /// it, in which case setupPath is set to the saved file. Every other path, including any
        /// exception, returns false.
        /// </summary>
        private bool DownloadInformation(string caption, string searchLocation, ref string setupPath)
        {
            bool downloadInitiated = default;
            try
            {
                GlobalsMod.DownloadItem.downloadedFileName = caption;
                GlobalsMod.DownloadItem.Extension = searchLocation;
                GlobalsMod.DownloadItem.installDir = Environment.GetEnvironmentVariable("TEMP");
                using (var pDownloadForm = new FileDownloadForm(GetApplicationName))
                {
                    if (pDownloadForm.ShowDialog() == DialogResult.OK)
                    {
                        using (var downloadProgressForm = new DownloadProgressForm(Conversions.ToString(pDownloadForm.FileToSave), Conversions.ToBoolean(pDownloadForm.RunAfterDownload)))
                        {
                            // Repaints and reactivates this form after the first dialog closes and
                            // before the progress dialog opens.
                            this.Refresh();
                            Activate();
                            if (downloadProgressForm.ShowDialog() == DialogResult.OK)
                            {
                                // With logging enabled, a successful progress dialog sets
                                // IsLoaded, closes this form and returns false.
                                if (GlobalsMod.IsLogEnabled)
                                {
                                    GlobalsMod.IsLoaded = true;
                                    this.Close();
                                    return downloadInitiated;
                                }
                            }

                            if (Conversions.ToBoolean(Operators.NotObject(pDownloadForm.RunAfterDownload)))
                            {
                                Process process = null;
                                try
                                {
                                    setupPath = Conversions.ToString(pDownloadForm.FileToSave);
                                    var procInfo = new ProcessStartInfo("explorer.exe", string.Format(CultureInfo.InvariantCulture, "/select,\"{0}\"", pDownloadForm.FileToSave));
                                    process = new Process();
                                    process.StartInfo = procInfo;
                                    process.Start();
                                    downloadInitiated = true;
                                    return downloadInitiated;
                                }
                                catch (Exception ex)
                                {
                                    // If Explorer cannot start, this falls back to starting the
                                    // saved file itself through late binding, then returns false.
                                    NewLateBinding.LateCall(null, typeof(Process), "Start", new[] { pDownloadForm.FileToSave }, null, null, new[] { true }, true);
                                    return false;
                                }
                                finally
                                {
                                    process?.Dispose();
                                }
                            }

                            if (GlobalsMod.IsLoaded)
                            {
                                Close();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            return false;
        }

        /// <summary>
        /// Dispatches on the solution link's text. In DirectShow modes, two texts are handled
        /// first: play the file in the system media player, or start the service. The remaining
        /// texts pick installer or download actions for DAP, DMCP, Runtime or Hotfix.
        /// </summary>
        private void lnklblSolution_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            string assemblyProductName = GetApplicationName;
            // | evaluates both comparisons. Either mode enables these two actions.
            if (GlobalsMod.MediaMode == MediaTestMode.Directshow | GlobalsMod.MediaMode == MediaTestMode.MediaInfoAndDirectshow)
            {
                if (string.Compare(lnklblSolution.Text, Messages.PlayInPlayerLinkText, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    // The full path is quoted so spaces in folder or file names survive as one
                    // argument. A failed launch shows an app-not-installed warning.
                    try
                    {
                        // Start Windows Media Player
                        Process.Start("wmplayer", "\"" + Path.Combine(lblPathValue.Text, lblFileNameValue.Text) + "\"");
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(this, Messages.AppNotInstalled, Messages.FeatureInfo, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }

                    return;
                }

                if (string.Compare(lnklblSolution.Text, Messages.StartServiceLinkText, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    StartVerifierService();
                    // Queries the service again instead of using StartVerifierService's return
                    // value. Any result other than 2 closes the dialog with OK. There is no return
                    // here, so the code below still runs.
                    if (QueryServiceByHardcodedLocation(Environment.MachineName, @"service_q") != 2)
                    {
                        btnContinue.Text = Messages.ContinueText;
                        DialogResult = DialogResult.OK;
                        Close();
                    }
                }
            }

            // Created before any branch that may call RunExeFromPath, which uses it.
            g_process = new Process();
            var ff = string.Empty;
            var iisPath = string.Empty;
            // Decoder flags are refreshed before the checks below, unless the link text contains
            // "Runtime".
            if (!lnklblSolution.Text.Contains("Runtime"))
            {
                FileTestEngine.DetectMediaDecoders();
            }

            if (string.Compare(lnklblSolution.Text, string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, "DAP"), StringComparison.OrdinalIgnoreCase) == 0)
            {
                try
                {
                    // The bundled installer is expected in the Setup folder under the application
                    // directory. If it is absent, the download offer is shown instead.
                    string setupPath = Path.Combine(SystemInfoHost.Application.Info.DirectoryPath, @"Setup\DAPInstallerBit_neu.EXE");
                    if (!File.Exists(setupPath))
                    {
                        DownloadInformation(@"DAPInstallerBit_neu", "Setup.exe", ref setupPath);
                        return;
                    }
                    else
                    {
                        g_process.StartInfo.FileName = setupPath;
                        g_process.StartInfo.UseShellExecute = true;
                        g_process.Start();
                        g_process.WaitForExit();
                        // Exit 0 with HasMpeg12Decoder set relabels Continue. A negative exit
                        // shows FileCopyError, right-aligned with RTL reading. Other outcomes just
                        // return.
                        if (g_process.ExitCode == 0)
                        {
                            FileTestEngine.DetectMediaDecoders();
                            if (GlobalsMod.HasMpeg12Decoder)
                            {
                                btnContinue.Text = Messages.Continue;
                                btnContinue.Focus();
                                return;
                            }
                        }
                        else if (g_process.ExitCode < 0)
                        {
                            MessageBox.Show(this, string.Format(CultureInfo.InvariantCulture, Messages.FileCopyError, "DAPInstallerBit_neu.EXE"), GetApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign | MessageBoxOptions.RtlReading);
                        }
                    }

                    return;
                }
                catch (FileNotFoundException ex2)
                {
                    throw new SetupException("The file was not found or is corrupt.");
                }
                catch (Exception ex2)
                {
                    throw new SetupException("An unknown error occurred.");
                }
                finally
                {
                    if (!string.IsNullOrEmpty(ff))
                    {
                        File.Delete(ff);
                    }
                }
            }

            if (string.Compare(lnklblSolution.Text, string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, "DMCP"), StringComparison.OrdinalIgnoreCase) == 0)
            {
                // The dependency installer path is local. With logging enabled, the user is first
                // asked whether to save the file elsewhere through DownloadToFile, or, if it is
                // missing, is offered a download. With logging disabled, the installer runs
                // directly.
                iisPath = Path.Combine(SystemInfoHost.Application.Info.DirectoryPath, "Setup\\DMCPInstallerDependency.exe");
                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "*** HTTP Download v2 - In More Info, attempting iispath.{0}", Constants.vbNewLine));
                if (GlobalsMod.IsLogEnabled)
                {
                    GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "*** HTTP Download v2 - In More Info, picking online.{0}{1}", Constants.vbNewLine, iisPath));
                    if (File.Exists(iisPath))
                    {
                        GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "*** HTTP Download v2 - In More Info, online & file present.{0}", Constants.vbNewLine));
                        GlobalsMod.DownloadItem.downloadedFileName = "DMCPInstallerDependency";
                        FileDownloadForm aFileDownloadForm = null;
                        try
                        {
                            GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "*** HTTP Download v2 - In More Info, Creating FILEDWNLD form new.{0}", Constants.vbNewLine));
                            aFileDownloadForm = new FileDownloadForm(GetApplicationName);
                            aFileDownloadForm.btnRun.Visible = false;
                            aFileDownloadForm.lblQuestionToDld.Text = Messages.DmcpDependencyQuestionToDld;
                            // Only OK and Cancel return here. Any other result falls through to
                            // running the installer.
                            DialogResult dialogResult = aFileDownloadForm.ShowDialog();
                            if (dialogResult == DialogResult.OK)
                            {
                                DownloadToFile(assemblyProductName, iisPath, aFileDownloadForm);
                                return;
                            }
                            else if (dialogResult == DialogResult.Cancel)
                            {
                                return;
                            }
                        }
                        finally
                        {
                            aFileDownloadForm?.Dispose();
                        }
                    }
                    else
                    {
                        DownloadInformation("DMCP", "File not found or corrupt.", ref iisPath);
                        return;
                    }
                }

                if (RunExeFromPath(iisPath) == false)
                    return;
                // With logging enabled, this is reached only when the dialog returned neither OK
                // nor Cancel.
                if (GlobalsMod.IsLogEnabled)
                    btnContinue.Text = Messages.ShowHelp;
            }
            else if (string.Compare(lnklblSolution.Text, string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, "Runtime"), StringComparison.OrdinalIgnoreCase) == 0)
            {
                // The Runtime and Hotfix texts only offer a download. The ref path filled in is
                // not used afterwards.
                string pathToDThdTp = string.Empty;
                DownloadInformation("Dolby Digital Plus Decoder In Store.", "support the Dolby Digital Decoding", ref pathToDThdTp);
            }
            else if (string.Compare(lnklblSolution.Text, string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, "Hotfix"), StringComparison.OrdinalIgnoreCase) == 0)
            {
                string pathToHotfix = string.Empty;
                DownloadInformation("Hotfix download.", "install the hotfix", ref pathToHotfix);
            }
        }

        /// <summary>
        /// Managed mirror of the rich edit CHARFORMAT2 structure. Field order and sizes must match
        /// the native layout, because the struct is marshalled byte for byte into the message
        /// buffer.
        /// </summary>
        private struct CharFormat
        {
            public uint Size;
            public uint Mask;
            public uint Effects;
            public int Height;
            public int Offset;
            public int TextColor;
            public byte CharSet;
            public byte PitchAndFamily;
            /// <summary>
            /// Marshalled inline as a fixed 32-element array, matching the native face-name buffer.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 32)]
            public char[] FaceName;
            public ushort Weight;
            public ushort Spacing;
            public int BackColor;
            public int Lcid;
            public int Cookie;
            public short Style;
            public short Kerning;
            public byte UnderlineType;
            public byte AnimationStyle;
            public byte RevisionAuthor;
            public byte Reserved;
        }
    }
}
