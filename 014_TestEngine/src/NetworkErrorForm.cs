/*
 * Builds a fixed-size error dialog entirely in code, with one label and one OK button, set to
 * centre on its parent.
 */
using System.Drawing;
using System.Windows.Forms;

namespace TestEngine
{
	/// <summary>
	/// Tells that a download failed.
	/// </summary>
	public class NetworkErrorForm : Form
	{
		internal Label lblMessage = new Label();

		internal Button btnOk = new Button();

		public NetworkErrorForm()
		{
			Text = "Download failed";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new Size(360, 100);
			lblMessage.SetBounds(12, 12, 336, 45);
			lblMessage.Text = "The file could not be downloaded. Check the network connection and try again.";
			btnOk.SetBounds(268, 65, 80, 25);
			btnOk.Text = "OK";
			// With DialogResult set, a click closes the form when shown by ShowDialog and returns
			// OK; AcceptButton and CancelButton make Enter and Esc press the same button.
			btnOk.DialogResult = DialogResult.OK;
			AcceptButton = btnOk;
			CancelButton = btnOk;
			Controls.AddRange(new Control[] { lblMessage, btnOk });
		}
	}
}
