namespace TestEngine {
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;

    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class AddFileForm : Form {

        private System.ComponentModel.IContainer components;
        [AccessedThroughProperty("lblFileAddedCount")]
        private Label _lblFileAddedCount;
        [AccessedThroughProperty("lblCurrentFilePath")]
        private Label _lblCurrentFilePath;
        [AccessedThroughProperty("pbarAddFilePercentage")]
        private ProgressBar _pbarAddFilePercentage;
        [AccessedThroughProperty("lblAddingFiles")]
        private Label _lblAddingFiles;
        [AccessedThroughProperty("lblScanningPercent")]
        private Label _lblScanningPercent;
        [AccessedThroughProperty("lblFilesAnalyzedValue")]
        private Label _lblFilesAnalyzedValue;
        [AccessedThroughProperty("lblDpiCheck")]
        private Label _lblDpiCheck;
        [AccessedThroughProperty("btnCancelAddingFiles")]
        private Button _btnCancelAddingFiles;
        [AccessedThroughProperty("Panel1")]
        private Panel _Panel1;
        [AccessedThroughProperty("lblFileNameValue")]
        private Label _lblFileNameValue;
        [AccessedThroughProperty("lblFilesAnalyzed")]
        private Label _lblFilesAnalyzed;
        [AccessedThroughProperty("lblFileName")]
        private Label _lblFileName;
        [AccessedThroughProperty("lblLocation")]
        private Label _lblLocation;
        [AccessedThroughProperty("lblFilesAdded")]
        private Label _lblFilesAdded;
        [AccessedThroughProperty("pbxMarqueeProgress")]
        private PictureBox _pbxMarqueeProgress;

        [MethodImpl(MethodImplOptions.NoInlining)]
        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing) {
            if (disposing && this.components != null) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [DebuggerStepThrough()]
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddFileForm));
            this.lblFileAddedCount = new System.Windows.Forms.Label();
            this.lblCurrentFilePath = new System.Windows.Forms.Label();
            this.pbarAddFilePercentage = new System.Windows.Forms.ProgressBar();
            this.lblAddingFiles = new System.Windows.Forms.Label();
            this.lblScanningPercent = new System.Windows.Forms.Label();
            this.lblFilesAnalyzedValue = new System.Windows.Forms.Label();
            this.lblDpiCheck = new System.Windows.Forms.Label();
            this.btnCancelAddingFiles = new System.Windows.Forms.Button();
            this.Panel1 = new System.Windows.Forms.Panel();
            this.pbxMarqueeProgress = new System.Windows.Forms.PictureBox();
            this.lblFilesAdded = new System.Windows.Forms.Label();
            this.lblFileNameValue = new System.Windows.Forms.Label();
            this.lblFilesAnalyzed = new System.Windows.Forms.Label();
            this.lblFileName = new System.Windows.Forms.Label();
            this.lblLocation = new System.Windows.Forms.Label();
            this.Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbxMarqueeProgress)).BeginInit();
            this.SuspendLayout();
            // 
            // lblFileAddedCount
            // 
            resources.ApplyResources(this.lblFileAddedCount, StringResources.ResourceStrings.GetString(0));
            this.lblFileAddedCount.AutoEllipsis = true;
            this.lblFileAddedCount.Name = StringResources.ResourceStrings.GetString(0);
            // 
            // lblCurrentFilePath
            // 
            resources.ApplyResources(this.lblCurrentFilePath, StringResources.ResourceStrings.GetString(38));
            this.lblCurrentFilePath.AutoEllipsis = true;
            this.lblCurrentFilePath.Name = StringResources.ResourceStrings.GetString(38);
            // 
            // pbarAddFilePercentage
            // 
            resources.ApplyResources(this.pbarAddFilePercentage, StringResources.ResourceStrings.GetString(78));
            this.pbarAddFilePercentage.Name = StringResources.ResourceStrings.GetString(78);
            // 
            // lblAddingFiles
            // 
            resources.ApplyResources(this.lblAddingFiles, StringResources.ResourceStrings.GetString(124));
            this.lblAddingFiles.Name = StringResources.ResourceStrings.GetString(124);
            // 
            // lblScanningPercent
            // 
            resources.ApplyResources(this.lblScanningPercent, StringResources.ResourceStrings.GetString(156));
            this.lblScanningPercent.AutoEllipsis = true;
            this.lblScanningPercent.Name = StringResources.ResourceStrings.GetString(156);
            // 
            // lblFilesAnalyzedValue
            // 
            resources.ApplyResources(this.lblFilesAnalyzedValue, StringResources.ResourceStrings.GetString(196));
            this.lblFilesAnalyzedValue.AutoEllipsis = true;
            this.lblFilesAnalyzedValue.Name = StringResources.ResourceStrings.GetString(196);
            // 
            // lblDpiCheck
            // 
            resources.ApplyResources(this.lblDpiCheck, StringResources.ResourceStrings.GetString(242));
            this.lblDpiCheck.Name = StringResources.ResourceStrings.GetString(242);
            // 
            // btnCancelAddingFiles
            // 
            resources.ApplyResources(this.btnCancelAddingFiles, StringResources.ResourceStrings.GetString(268));
            this.btnCancelAddingFiles.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancelAddingFiles.Name = StringResources.ResourceStrings.GetString(268);
            // 
            // Panel1
            // 
            resources.ApplyResources(this.Panel1, StringResources.ResourceStrings.GetString(312));
            this.Panel1.Controls.Add(this.pbxMarqueeProgress);
            this.Panel1.Controls.Add(this.lblFilesAdded);
            this.Panel1.Controls.Add(this.lblFileNameValue);
            this.Panel1.Controls.Add(this.lblFilesAnalyzed);
            this.Panel1.Controls.Add(this.lblFileName);
            this.Panel1.Controls.Add(this.lblLocation);
            this.Panel1.Controls.Add(this.lblFilesAnalyzedValue);
            this.Panel1.Controls.Add(this.btnCancelAddingFiles);
            this.Panel1.Controls.Add(this.lblAddingFiles);
            this.Panel1.Controls.Add(this.pbarAddFilePercentage);
            this.Panel1.Controls.Add(this.lblCurrentFilePath);
            this.Panel1.Controls.Add(this.lblFileAddedCount);
            this.Panel1.Name = StringResources.ResourceStrings.GetString(312);
            // 
            // pbxMarqueeProgress
            // 
            resources.ApplyResources(this.pbxMarqueeProgress, StringResources.ResourceStrings.GetString(328));
            this.pbxMarqueeProgress.Image = (System.Drawing.Image)global::Properties.LocalizedResources.LoadImage();
            this.pbxMarqueeProgress.Name = StringResources.ResourceStrings.GetString(328);
            this.pbxMarqueeProgress.TabStop = false;
            // 
            // lblFilesAdded
            // 
            resources.ApplyResources(this.lblFilesAdded, StringResources.ResourceStrings.GetString(368));
            this.lblFilesAdded.Name = StringResources.ResourceStrings.GetString(368);
            // 
            // lblFileNameValue
            // 
            resources.ApplyResources(this.lblFileNameValue, StringResources.ResourceStrings.GetString(398));
            this.lblFileNameValue.AutoEllipsis = true;
            this.lblFileNameValue.Name = StringResources.ResourceStrings.GetString(398);
            // 
            // lblFilesAnalyzed
            // 
            resources.ApplyResources(this.lblFilesAnalyzed, StringResources.ResourceStrings.GetString(434));
            this.lblFilesAnalyzed.Name = StringResources.ResourceStrings.GetString(434);
            // 
            // lblFileName
            // 
            resources.ApplyResources(this.lblFileName, StringResources.ResourceStrings.GetString(470));
            this.lblFileName.Name = StringResources.ResourceStrings.GetString(470);
            // 
            // lblLocation
            // 
            resources.ApplyResources(this.lblLocation, StringResources.ResourceStrings.GetString(496));
            this.lblLocation.Name = StringResources.ResourceStrings.GetString(496);
            // 
            // AddFileForm
            // 
            resources.ApplyResources(this, StringResources.ResourceStrings.GetString(522));
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancelAddingFiles;
            this.ControlBox = false;
            this.Controls.Add(this.Panel1);
            this.Controls.Add(this.lblScanningPercent);
            this.Controls.Add(this.lblDpiCheck);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringResources.ResourceStrings.GetString(536);
            this.ShowInTaskbar = false;
            this.Panel1.ResumeLayout(false);
            this.Panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbxMarqueeProgress)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        internal virtual Label lblFileAddedCount {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblFileAddedCount;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblFileAddedCount = value;
            }
        }
        internal virtual Label lblCurrentFilePath {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblCurrentFilePath;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblCurrentFilePath = value;
            }
        }
        internal virtual ProgressBar pbarAddFilePercentage {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._pbarAddFilePercentage;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._pbarAddFilePercentage = value;
            }
        }
        internal virtual Label lblAddingFiles {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblAddingFiles;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblAddingFiles = value;
            }
        }
        internal virtual Label lblScanningPercent {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblScanningPercent;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblScanningPercent = value;
            }
        }
        internal virtual Label lblFilesAnalyzedValue {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblFilesAnalyzedValue;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblFilesAnalyzedValue = value;
            }
        }
        internal virtual Label lblDpiCheck {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblDpiCheck;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblDpiCheck = value;
            }
        }

        internal virtual Button btnCancelAddingFiles {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._btnCancelAddingFiles;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                EventHandler value1 = new EventHandler(this.btnCancelAddingFiles_Click);
                if (this._btnCancelAddingFiles != null) {
                    this._btnCancelAddingFiles.Click -= value1;
                }
                this._btnCancelAddingFiles = value;
                if (this._btnCancelAddingFiles != null) {
                    this._btnCancelAddingFiles.Click += value1;
                }
            }
        }
        internal virtual Panel Panel1 {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._Panel1;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._Panel1 = value;
            }
        }
        internal virtual Label lblFileNameValue {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblFileNameValue;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblFileNameValue = value;
            }
        }
        internal virtual Label lblFilesAnalyzed {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblFilesAnalyzed;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblFilesAnalyzed = value;
            }
        }
        internal virtual Label lblFileName {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblFileName;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblFileName = value;
            }
        }
        internal virtual Label lblLocation {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblLocation;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblLocation = value;
            }
        }
        internal virtual Label lblFilesAdded {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._lblFilesAdded;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._lblFilesAdded = value;
            }
        }
        internal virtual PictureBox pbxMarqueeProgress {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get {
                return this._pbxMarqueeProgress;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            set {
                this._pbxMarqueeProgress = value;
            }
        }
    }
}
