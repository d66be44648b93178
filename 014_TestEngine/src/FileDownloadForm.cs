using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace TestEngine
{
	/// <summary>
	/// Asks whether to download a missing component: Run downloads and starts it, Save downloads
	/// it to FileToSave, Cancel does neither.
	/// </summary>
	public class FileDownloadForm : Form
	{
		internal Label lblQuestionToDld = new Label();

		internal Button btnRun = new Button();

		internal Button btnSave = new Button();

		internal Button btnCancel = new Button();

		public FileDownloadForm(string appName)
		{
			Text = appName;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(400, 110);
			lblQuestionToDld.SetBounds(12, 12, 376, 50);
			lblQuestionToDld.Text = appName + " needs a component that is not installed. Do you want to download it?";
			btnRun.SetBounds(132, 75, 80, 25);
			btnRun.Text = "Run";
			btnRun.Click += (sender, e) => Choose(true);
			btnSave.SetBounds(220, 75, 80, 25);
			btnSave.Text = "Save";
			btnSave.Click += (sender, e) => Choose(false);
			btnCancel.SetBounds(308, 75, 80, 25);
			btnCancel.Text = "Cancel";
			btnCancel.DialogResult = DialogResult.Cancel;
			CancelButton = btnCancel;
			Controls.AddRange(new Control[] { lblQuestionToDld, btnRun, btnSave, btnCancel });
		}

		public bool RunAfterDownload { get; private set; }

		/// <summary>
		/// The download's file: in the install folder when one is set, else in the temporary folder.
		/// </summary>
		public string FileToSave { get; private set; }

		private void Choose(bool runAfterDownload)
		{
			string folder = string.IsNullOrEmpty(GlobalsMod.DownloadItem.installDir) ? Path.GetTempPath() : GlobalsMod.DownloadItem.installDir;
			RunAfterDownload = runAfterDownload;
			FileToSave = Path.Combine(folder, GlobalsMod.DownloadItem.UpdateFileName());
			DialogResult = DialogResult.OK;
		}
	}
}
