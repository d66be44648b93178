/*
 * Shows a fixed-border dialog window with a label, a close button and a picture box, taking their
 * layout and text from the form's embedded resources. When the form loads, the picture box gets
 * the system error icon, and the close button doubles as the form's cancel button.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace TestEngine
{
	[DesignerGenerated]
	public class MessageForm : Form
	{
		private IContainer components;

		[AccessedThroughProperty("pbxIcon")]
		private PictureBox _pbxIcon;

		[AccessedThroughProperty("btnClose")]
		private Button _btnClose;

		[AccessedThroughProperty("lblMessage")]
		private Label _lblMessage;

		[MethodImpl(MethodImplOptions.NoInlining)]
		public MessageForm()
		{
			// The handler is attached before InitializeComponent but runs only when the form is
			// first shown, so pbxIcon already exists by then.
			base.Load += new System.EventHandler(MessageForm_Load);
			InitializeComponent();
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try
			{
				// The null check skips disposal when no component container was created, so only
				// base.Dispose runs.
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MessageForm));
			this.pbxIcon = new System.Windows.Forms.PictureBox();
			this.btnClose = new System.Windows.Forms.Button();
			this.lblMessage = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.pbxIcon)).BeginInit();
			this.SuspendLayout();
			resources.ApplyResources(this.pbxIcon, global::StringResources.ResourceStrings.GetString(26138));
			this.pbxIcon.Name = global::StringResources.ResourceStrings.GetString(26138);
			this.pbxIcon.TabStop = false;
			resources.ApplyResources(this.btnClose, global::StringResources.ResourceStrings.GetString(26156));
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Name = global::StringResources.ResourceStrings.GetString(26156);
			this.btnClose.UseVisualStyleBackColor = true;
			resources.ApplyResources(this.lblMessage, global::StringResources.ResourceStrings.GetString(26176));
			this.lblMessage.Name = global::StringResources.ResourceStrings.GetString(26176);
			resources.ApplyResources(this, global::StringResources.ResourceStrings.GetString(522));
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnClose;
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.pbxIcon);
			this.Controls.Add(this.btnClose);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = global::StringResources.ResourceStrings.GetString(26200);
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			((System.ComponentModel.ISupportInitialize)(this.pbxIcon)).EndInit();
			this.ResumeLayout(false);
		}

		internal virtual PictureBox pbxIcon
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return _pbxIcon;
			}
			// Synchronized makes the setter lock on this form instance while it assigns the field.
			[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
			set
			{
				_pbxIcon = value;
			}
		}

		internal virtual Button btnClose
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return _btnClose;
			}
			[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
			set
			{
				_btnClose = value;
			}
		}

		internal virtual Label lblMessage
		{
			[MethodImpl(MethodImplOptions.NoInlining)]
			get
			{
				return _lblMessage;
			}
			[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
			set
			{
				_lblMessage = value;
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		private void MessageForm_Load(object sender, EventArgs e)
		{
			// ToBitmap converts the shared system icon to a Bitmap, which is what the picture box
			// displays.
			pbxIcon.Image = (Image)SystemIcons.Error.ToBitmap();
		}
	}
}
