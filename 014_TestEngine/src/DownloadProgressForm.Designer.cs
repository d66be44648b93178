using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace TestEngine;

[DesignerGenerated()]
public partial class DownloadProgressForm : global::System.Windows.Forms.Form
{
	// Form overrides dispose to clean up the component list.
	[global::System.Diagnostics.DebuggerNonUserCode()]
	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	// Required by the Windows Form Designer
	private global::System.ComponentModel.IContainer components;

	[AccessedThroughProperty("Label1")]
	private global::System.Windows.Forms.Label _Label1;

	[AccessedThroughProperty("lblPercentComplete")]
	private global::System.Windows.Forms.Label _lblPercentComplete;

	[AccessedThroughProperty("Label3")]
	private global::System.Windows.Forms.Label _Label3;

	[AccessedThroughProperty("lblBytesCopied")]
	private global::System.Windows.Forms.Label _lblBytesCopied;

	[AccessedThroughProperty("lblTransferRate")]
	private global::System.Windows.Forms.Label _lblTransferRate;

	[AccessedThroughProperty("pbarDownloadStatus")]
	private global::System.Windows.Forms.ProgressBar _pbarDownloadStatus;

	[AccessedThroughProperty("btnCancel")]
	private global::System.Windows.Forms.Button _btnCancel;

	[AccessedThroughProperty("lblEstimatedTime")]
	private global::System.Windows.Forms.Label _lblEstimatedTime;

	[AccessedThroughProperty("lblDwonloadStatus")]
	private global::System.Windows.Forms.Label _lblDwonloadStatus;

	// NOTE: The following procedure is required by the Windows Form Designer
	// It can be modified using the Windows Form Designer.  
	// Do not modify it using the code editor.
	[global::System.Diagnostics.DebuggerStepThrough()]
	private void InitializeComponent()
	{
		var resources = new System.ComponentModel.ComponentResourceManager(typeof(DownloadProgressForm));
		Label1 = new global::System.Windows.Forms.Label();
		lblPercentComplete = new global::System.Windows.Forms.Label();
		Label3 = new global::System.Windows.Forms.Label();
		lblBytesCopied = new global::System.Windows.Forms.Label();
		lblTransferRate = new global::System.Windows.Forms.Label();
		pbarDownloadStatus = new global::System.Windows.Forms.ProgressBar();
		btnCancel = new global::System.Windows.Forms.Button();
		lblEstimatedTime = new global::System.Windows.Forms.Label();
		lblDwonloadStatus = new global::System.Windows.Forms.Label();
		SuspendLayout();
		// 
		// Label1
		// 
		resources.ApplyResources(Label1, "Label1");
		Label1.Name = "Label1";
		// 
		// lblPercentComplete
		// 
		resources.ApplyResources(lblPercentComplete, "lblPercentComplete");
		lblPercentComplete.Name = "lblPercentComplete";
		// 
		// Label3
		// 
		resources.ApplyResources(Label3, "Label3");
		Label3.Name = "Label3";
		// 
		// lblBytesCopied
		// 
		resources.ApplyResources(lblBytesCopied, "lblBytesCopied");
		lblBytesCopied.Name = "lblBytesCopied";
		// 
		// lblTransferRate
		// 
		resources.ApplyResources(lblTransferRate, "lblTransferRate");
		lblTransferRate.Name = "lblTransferRate";
		// 
		// pbarDownloadStatus
		// 
		resources.ApplyResources(pbarDownloadStatus, "pbarDownloadStatus");
		pbarDownloadStatus.Name = "pbarDownloadStatus";
		// 
		// btnCancel
		// 
		resources.ApplyResources(btnCancel, "btnCancel");
		btnCancel.DialogResult = global::System.Windows.Forms.DialogResult.Cancel;
		btnCancel.Name = "btnCancel";
		btnCancel.UseVisualStyleBackColor = true;
		// 
		// lblEstimatedTime
		// 
		resources.ApplyResources(lblEstimatedTime, "lblEstimatedTime");
		lblEstimatedTime.Name = "lblEstimatedTime";
		// 
		// lblDwonloadStatus
		// 
		resources.ApplyResources(lblDwonloadStatus, "lblDwonloadStatus");
		lblDwonloadStatus.Name = "lblDwonloadStatus";
		// 
		// DownloadProgressForm
		// 
		resources.ApplyResources(this, "$this");
		AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
		CancelButton = btnCancel;
		Controls.Add(lblEstimatedTime);
		Controls.Add(btnCancel);
		Controls.Add(pbarDownloadStatus);
		Controls.Add(lblTransferRate);
		Controls.Add(Label3);
		Controls.Add(lblBytesCopied);
		Controls.Add(lblPercentComplete);
		Controls.Add(Label1);
		Controls.Add(lblDwonloadStatus);
		FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
		MaximizeBox = false;
		MinimizeBox = false;
		Name = "DownloadProgressForm";
		ShowInTaskbar = false;
		ResumeLayout(false);
		PerformLayout();
	}

	internal virtual global::System.Windows.Forms.Label Label1
	{
		get
		{
			return _Label1;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_Label1 = value;
		}
	}

	internal virtual global::System.Windows.Forms.Label lblPercentComplete
	{
		get
		{
			return _lblPercentComplete;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_lblPercentComplete = value;
		}
	}

	internal virtual global::System.Windows.Forms.Label Label3
	{
		get
		{
			return _Label3;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_Label3 = value;
		}
	}

	internal virtual global::System.Windows.Forms.Label lblBytesCopied
	{
		get
		{
			return _lblBytesCopied;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_lblBytesCopied = value;
		}
	}

	internal virtual global::System.Windows.Forms.Label lblTransferRate
	{
		get
		{
			return _lblTransferRate;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_lblTransferRate = value;
		}
	}

	internal virtual global::System.Windows.Forms.ProgressBar pbarDownloadStatus
	{
		get
		{
			return _pbarDownloadStatus;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_pbarDownloadStatus = value;
		}
	}

	internal virtual global::System.Windows.Forms.Button btnCancel
	{
		get
		{
			return _btnCancel;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			global::System.EventHandler value2 = btnCancel_Click;
			var obj = _btnCancel;
			if (obj != null)
			{
				obj.Click -= value2;
			}
			_btnCancel = value;
			obj = _btnCancel;
			if (obj != null)
			{
				obj.Click += value2;
			}
		}
	}

	internal virtual global::System.Windows.Forms.Label lblEstimatedTime
	{
		get
		{
			return _lblEstimatedTime;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_lblEstimatedTime = value;
		}
	}

	internal virtual global::System.Windows.Forms.Label lblDwonloadStatus
	{
		get
		{
			return _lblDwonloadStatus;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			_lblDwonloadStatus = value;
		}
	}

	private global::System.Net.WebClient objWebClient
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		get
		{
			return _objWebClient;
		}

		[MethodImpl(MethodImplOptions.Synchronized | MethodImplOptions.NoInlining)]
		set
		{
			global::System.Net.DownloadProgressChangedEventHandler value1 = _objWebClient_DownloadProgressChanged;
			global::System.ComponentModel.AsyncCompletedEventHandler value2 = _objWebClient_DownloadFileCompleted;
			var webClient = _objWebClient;
			if (webClient != null)
			{
				webClient.DownloadProgressChanged -= value1;
				webClient.DownloadFileCompleted -= value2;
			}
			_objWebClient = value;
			webClient = _objWebClient;
			if (webClient != null)
			{
				webClient.DownloadProgressChanged += value1;
				webClient.DownloadFileCompleted += value2;
			}
		}
	}
}
