namespace TestEngine {
    using System;
    using Microsoft.VisualBasic;
    using System.Windows.Forms;

    public partial class AddFileForm {

        public AddFileForm() {
            this.Activated += this.AddFileForm_Activated;
            this.FormClosing += this.AddFileForm_FormClosing;
            this.Load += this.AddFileForm_Load;

			GlobalsMod.ApplyCurrentCulture(GlobalsMod.Culture.Name);
			
            // This call is required by the designer.
			this.InitializeComponent();
			threadSafeSetter = new ThreadSafePropertySetter(this);

        }

        public event EventHandler<EventArgs> AddingCompleteOrCanceled;

        public event EventHandler<EventArgs> StartAddingFiles;

		internal ThreadSafePropertySetter threadSafeSetter;
        private void btnCancelAddingFiles_Click(object o, EventArgs s) {
			DialogResult = DialogResult.Abort;
			Close();
        }

        private void AddFileForm_Activated(object o, EventArgs s) {
			pbxMarqueeProgress.Refresh();
        }

        private void AddFileForm_FormClosing(object o, FormClosingEventArgs s) {
			if (DialogResult == DialogResult.Abort|(DialogResult == DialogResult.Cancel)) {
				DialogResult = DialogResult.Abort;
				Application.DoEvents();
				EventHandler<EventArgs> t = this.AddingCompleteOrCanceled;
				if (t != null) {
					t(this, new EventArgs());
				}
			}
			//Disposes of the marqueeProgress Image if it exists, otherwise, the resources are kept locked until the program closes.
			if (!(pbxMarqueeProgress.Image == null)) {
				pbxMarqueeProgress.Image.Dispose();
				pbxMarqueeProgress.Image = null;
			}
        }

        private void AddFileForm_Load(object sender, EventArgs e) {
			GetDpiSetting();
			btnCancelAddingFiles.Focus();
			pbxMarqueeProgress.Refresh();
			EventHandler<EventArgs> handler = this.StartAddingFiles;
			if (handler != null) {
				handler(this, new EventArgs());
			}
        }

        private void GetDpiSetting() {
			//This gets the current scaling; on some systems the resolution may not be integer-divisible by 100, so we need to check explicitly.
			//This works by taking the label width (or height) and dividing it by the baseline 200 (@100% DPI, the width of the label is 200px).
			try {
				GlobalsMod.DpiScaleX = lblDpiCheck.Width / 200d;
				GlobalsMod.DpiScaleY = lblDpiCheck.Height / 200d;
				
				//Sometimes we may get a size of 0 at launch; set the scaling factor back to baseline if this happens.
				if ((GlobalsMod.DpiScaleX == 0d) | (GlobalsMod.DpiScaleY == 0d)) {
					GlobalsMod.DpiScaleX = 1d;
					GlobalsMod.DpiScaleY = 1d;
				}
			}
			catch (ArithmeticException) {
				GlobalsMod.DpiScaleX = 1d;
				GlobalsMod.DpiScaleY = 1d;
			}
        }
    }
}
