/*
 * Downloads a file asynchronously when the form is shown, reports progress in the labels and
 * progress bar, and closes with a dialog result that reflects the outcome. The constructor picks
 * the target path, Shown starts the WebClient download and the stopwatch, and on some systems it
 * also starts a one-second watchdog timer. Each progress event resets a tick counter that the
 * timer increments. If no progress arrives for about 32 seconds, the timer marks a timeout and
 * cancels, and the completion handler then shows the network error dialog. When a successful
 * download is flagged to run, the file is launched with the runas verb.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Net;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace TestEngine;

public partial class DownloadProgressForm
{
	/// <summary>
	/// Backing field for objWebClient, whose setter moves the progress and completion handlers from
	/// the old client to the new one.
	/// </summary>
	private WebClient _objWebClient;

	/// <summary>
	/// Its elapsed seconds divide the bytes received to give the transfer rate.
	/// </summary>
	private Stopwatch objConnectTimer = new Stopwatch();

	private string strFilePath;

	private bool blRun;

	/// <summary>
	/// Set by the first progress event so that the total-size text is built only once.
	/// </summary>
	private bool blUnit;

	private string strSize;

	private string strCopied;

	private Timer objTimer;

	/// <summary>
	/// Timer ticks since the last progress event; each progress event resets it to zero.
	/// </summary>
	private int intCount;

	/// <summary>
	/// Lets the completion handler tell a watchdog cancel apart from a user or form-closing cancel,
	/// which it ignores.
	/// </summary>
	private bool blTimedOut;

	public DownloadProgressForm(string saveAt, bool runAfterDownload)
	{
		base.FormClosing += DownloadProgressForm_FormClosing;
		base.Shown += DownloadProgressForm_Shown;
		InitializeComponent();
		if (runAfterDownload)
		{
			// When the file is to be run, saveAt is ignored and the file goes to TEMP under the
			// update file name plus a resource suffix.
			strFilePath = Environment.GetEnvironmentVariable("TEMP") + "\\" + GlobalsMod.DownloadItem.UpdateFileName() + StringResources.ResourceStrings.GetString(898);
		}
		else
		{
			strFilePath = saveAt;
		}
		blRun = runAfterDownload;
	}

	private void _objWebClient_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
	{
		checked
		{
			try
			{
				if (!e.Cancelled)
				{
					if (e.Error != null)
					{
						Hide();
						NetworkError();
						base.DialogResult = DialogResult.Cancel;
						Close();
					}
					else
					{
						if (blRun)
						{
							// The result is set and Close is called before the launch. A
							// Win32Exception from Process.Start clears the log and loaded flags.
							base.DialogResult = DialogResult.OK;
							Close();
							ProcessStartInfo startInfo = new ProcessStartInfo(strFilePath);
							startInfo.Verb = "runas";
							using (Process process = new Process())
							{
								process.StartInfo = startInfo;
								process.Start();
							}
						}
						else
						{
							Close();
						}
					}
				}
				else if (blTimedOut)
				{
					Hide();
					NetworkError();
					base.DialogResult = DialogResult.Cancel;
					Close();
				}
			}
			catch (Win32Exception ex)
			{
				ProjectData.SetProjectError(ex);
				GlobalsMod.IsLogEnabled = false;
				GlobalsMod.IsLoaded = false;
				ProjectData.ClearProjectError();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}
	}

	private void _objWebClient_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
	{
		checked
		{
			try
			{
				intCount = 0;
				// Example: 2,048,000 bytes after 4 seconds gives 2000 / 4 = 500 Kb/s.
				lblTransferRate.Text = Conversions.ToString(Math.Round(e.BytesReceived / 1024.0 / objConnectTimer.Elapsed.TotalSeconds, 0)) + "Kb/s";
				double kilobytesPerSecond = e.BytesReceived / 1024.0 / objConnectTimer.Elapsed.TotalSeconds;
				// Example: 1,024,000 bytes left at 500 KB/s gives 2 seconds. At zero received
				// bytes the rate is 0, the checked cast overflows, and the ArithmeticException
				// handler skips the rest of this update.
				int secondsLeft = (int)Math.Round((e.TotalBytesToReceive - e.BytesReceived) / (kilobytesPerSecond * 1024.0));
				pbarDownloadStatus.Value = e.ProgressPercentage;
				lblPercentComplete.Text = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.PercentCompleteFormat(), e.ProgressPercentage);
				if (!blUnit)
				{
					// Example: 3,145,728 total bytes shows as 3 plus the MB suffix. Below 1024
					// bytes the raw count is shown with no suffix.
					if (e.TotalBytesToReceive >= 1048576)
					{
						strSize = Conversions.ToString(Math.Round(e.TotalBytesToReceive / 1048576.0, 2));
						strSize += StringResources.ResourceStrings.GetString(942);
					}
					else if (e.TotalBytesToReceive >= 1024)
					{
						strSize = Conversions.ToString(Math.Round(e.TotalBytesToReceive / 1024.0, 2));
						strSize += StringResources.ResourceStrings.GetString(952);
					}
					else
					{
						strSize = Conversions.ToString(e.TotalBytesToReceive);
					}
					blUnit = true;
				}
				// The strict > means exactly 1,048,576 bytes shows as 1024 in KB.
				if (e.BytesReceived > 1048576)
				{
					strCopied = Strings.Format(Math.Round(e.BytesReceived / 1048576.0, 2), StringResources.ResourceStrings.GetString(962));
					strCopied += StringResources.ResourceStrings.GetString(942);
				}
				else if (e.BytesReceived > 1024)
				{
					strCopied = Strings.Format(Math.Round(e.BytesReceived / 1024.0, 0), "");
					strCopied += StringResources.ResourceStrings.GetString(952);
				}
				else
				{
					strCopied = Conversions.ToString(e.BytesReceived) + MessageCatalog.Messages.BytesSuffix();
				}
				lblBytesCopied.Text = GetCountDown(secondsLeft) + "\n" + string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.CopiedOfTotalFormat(), strCopied, strSize) + "& \n";
			}
			catch (ArithmeticException ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}
	}

	/// <summary>
	/// Example: 3725 seconds gives 1 hour, 2 minutes and 5 seconds to the hour format. Negative
	/// values fall into the seconds branch.
	/// </summary>
	private static string GetCountDown(int seconds)
	{
		if (seconds < 60)
		{
			return string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(988), seconds.ToString(CultureInfo.InvariantCulture));
		}
		if (seconds < 3600)
		{
			return string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(1006), Math.Truncate(seconds / 60.0).ToString(CultureInfo.InvariantCulture), (seconds % 60).ToString(CultureInfo.InvariantCulture));
		}
		return string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(1040), Math.Truncate(seconds / 3600.0).ToString(CultureInfo.InvariantCulture), Math.Truncate((seconds % 3600) / 60.0).ToString(CultureInfo.InvariantCulture), (seconds % 60).ToString(CultureInfo.InvariantCulture));
	}

	private void btnCancel_Click(object sender, EventArgs e)
	{
		GlobalsMod.IsLoaded = false;
		StopDownload();
		base.DialogResult = DialogResult.Cancel;
		Close();
	}

	private void DownloadProgressForm_FormClosing(object sender, FormClosingEventArgs e)
	{
		// Closing the form by any route cancels a running download.
		if (objWebClient != null)
		{
			objWebClient.CancelAsync();
		}
	}

	private void DownloadProgressForm_Shown(object sender, EventArgs e)
	{
		Refresh();
		DownloadSoftware();
	}

	private bool DownloadSoftware()
	{
		bool result = false;
		try
		{
			objWebClient = new WebClient();
			// Failures such as a malformed URL are caught below, show the network error and close
			// the form with Cancel.
			objWebClient.DownloadFileAsync(new Uri(GlobalsMod.DownloadItem.DownloadURL()), strFilePath);
			objConnectTimer.Start();
			startTimer();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Hide();
			NetworkError();
			base.DialogResult = DialogResult.Cancel;
			Close();
			ProjectData.ClearProjectError();
		}
		return result;
	}

	private bool StopDownload()
	{
		bool result;
		try
		{
			objWebClient.CancelAsync();
			stopTimer();
			result = true;
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			result = false;
			ProjectData.ClearProjectError();
		}
		return result;
	}

	private void NetworkError()
	{
		using NetworkErrorForm networkErrorForm = new NetworkErrorForm();
		networkErrorForm.ShowDialog(this);
	}

	private void startTimer()
	{
		string vData = null;
		// The watchdog is armed only when this call returns "True" in vData. Otherwise a stalled
		// download never times out.
		GlobalsMod.IsOsSupportedForDirectShow(ref vData);
		if (string.Compare(vData, "True", StringComparison.OrdinalIgnoreCase) == 0)
		{
			objTimer = new Timer();
			objTimer.Interval = 1000;
			objTimer.Tick += objTimer_Tick;
			blTimedOut = false;
			objTimer.Start();
		}
	}

	private void stopTimer()
	{
		if (objTimer != null)
		{
			objTimer.Stop();
			objTimer.Tick -= objTimer_Tick;
			objTimer.Dispose();
			objTimer = null;
		}
	}

	private void objTimer_Tick(object sender, EventArgs e)
	{
		// The check runs before the increment, so the cancel fires on the 32nd tick after the last
		// progress event.
		if (intCount > 30)
		{
			stopTimer();
			blTimedOut = true;
			objWebClient.CancelAsync();
		}
		intCount = checked(intCount + 1);
	}
}
