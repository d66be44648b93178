/*
 * Tests FileTestEngine.VerifyFile's more-info dialogs and DownloadProgressForm by running them on
 * the shared UI thread from Media.OnUiThread. Modal dialogs are answered by timer steps from
 * Media.Answer, and the events each run raises are gathered into a Run for the asserts. The
 * download tests point the DownloadAddress setting first at a file: URL folder and then at a
 * loopback HTTP server, and always reload the settings afterwards so later tests see the saved
 * values.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using ErrorReporter;
using MessageCatalog;
using Xunit;

namespace TestEngine.Tests
{
	/// <summary>
	/// The more-info dialog that a rejected file shows, and the download it offers.
	/// </summary>
	public class DialogTests
	{
		/// <summary>
		/// Collects what one Verify call observes, so the asserts can run after the UI thread has
		/// finished.
		/// </summary>
		private sealed class Run
		{
			public readonly List<string> Skipped = new List<string>();
			public readonly List<GlobalsMod.Result> Completions = new List<GlobalsMod.Result>();
			public readonly List<bool> WarningButton = new List<bool>();
			/// <summary>
			/// Set only after the engine is disposed, from the counter returned by Media.Answer.
			/// </summary>
			public int Dialogs;
		}

		/// <summary>
		/// VerifyFile with the more-info dialog on; steps answer the dialogs in turn.
		/// </summary>
		private static Run Verify(string[] files, params Action<MoreInfoForm>[] steps)
		{
			Run run = new Run();
			// EnableWarningMessageButton is a static event, so the handler must be removed in
			// finally or it would keep adding to this Run during later tests.
			EventHandler<EnableWarningMessageEventArgs> warning = (sender, e) => run.WarningButton.Add(e.IsToEnable);
			// FileAddingReason is static and holds reasons whose dialog was ticked off; clearing
			// it stops an earlier test from silencing this run's dialogs.
			FileTestEngine.FileAddingReason.Clear();
			FileTestEngine.EnableWarningMessageButton += warning;
			try
			{
				Media.OnUiThread(() =>
				{
					// The answering timer has to start before VerifyFile, because each dialog
					// blocks the UI thread in its own message loop and only the timer's ticks can
					// reach it.
					Func<int> answered = Media.Answer(steps);
					using (FileTestEngine engine = new FileTestEngine(new BugReporter(), true))
					{
						engine.FileSkipped += (sender, e) => run.Skipped.Add(Path.GetFileName(e.FileName) + ": " + e.SkipReason);
						engine.FileAddingCompletion += (sender, e) => run.Completions.Add(e.AddingResult);
						// Passing true for the engine's second argument turns the more-info dialog
						// on; VerifyFileTests passes the same value but sets ShowMoreInfo to
						// false.
						engine.VerifyFile(ProductName.DMCP, files, new VerifyFileTests.Added(), IntPtr.Zero, MediaTestMode.MediaInfoAndDirectshow, FileTestMode.AudioVideo);
					}
					// Read after VerifyFile returns, when no more dialogs can appear.
					run.Dialogs = answered();
				});
			}
			finally
			{
				// Runs even when OnUiThread rethrows a failure from the UI thread.
				FileTestEngine.EnableWarningMessageButton -= warning;
			}
			return run;
		}

		[Fact]
		public void The_dialogs_OK_skips_the_rejected_file_and_Abort_ends_the_run()
		{
			string folder = Media.NewFolder();
			string empty = Path.Combine(folder, "empty.wav");
			File.WriteAllBytes(empty, new byte[0]);
			// The order matters: missing.wav fails CheckFileLocation and raises the first dialog,
			// empty.wav fails CheckFileNotEmpty and raises the second, and tone.wav is never
			// reached.
			string[] files = { Path.Combine(folder, "missing.wav"), empty, Media.Wav(folder, "tone.wav") };

			Run run = Verify(files,
				dialog =>
				{
					Assert.Equal(Messages.InvalidPath(), dialog.lblReasonToShow.Text);
					// Continue lets the run go on without missing.wav.
					dialog.btnContinue.PerformClick();
				},
				dialog => dialog.btnAbort.PerformClick());

			// Abort on the second dialog ends the run, so empty.wav is not reported as skipped and
			// there is exactly one completion, Canceled.
			Assert.Equal(2, run.Dialogs);
			Assert.Equal(new[] { "missing.wav: " + Messages.InvalidPath() }, run.Skipped);
			Assert.Equal(GlobalsMod.Result.Canceled, Assert.Single(run.Completions));
		}

		[Fact]
		public void Do_not_show_keeps_a_reason_from_showing_again_until_it_is_unticked()
		{
			string folder = Media.NewFolder();
			// Neither file exists, so both fail with the same reason, InvalidPath.
			string[] files = { Path.Combine(folder, "a.wav"), Path.Combine(folder, "b.wav") };

			Run run = Verify(files, dialog =>
			{
				// Each change of the tick raises EnableWarningMessageButton: ticking sends false
				// and unticking sends true, which gives the three values asserted below.
				dialog.cbxDoNotShow.CheckState = CheckState.Checked;
				dialog.cbxDoNotShow.CheckState = CheckState.Unchecked;
				dialog.cbxDoNotShow.CheckState = CheckState.Checked;
				dialog.btnContinue.PerformClick();
			});

			// Only a.wav shows a dialog; b.wav's identical reason is skipped silently because it
			// is still ticked.
			Assert.Equal(1, run.Dialogs);
			Assert.Equal(new[] { false, true, false }, run.WarningButton);
			// The reason is stored once, as the enum value in decimal text.
			Assert.Equal(new object[] { ((int)GlobalsMod.ErrorMessage.InvalidPath).ToString() }, FileTestEngine.FileAddingReason.ToArray());
			Assert.Equal(new[] { "a.wav: " + Messages.InvalidPath(), "b.wav: " + Messages.InvalidPath() }, run.Skipped);
			// Clears the static list so the reason does not silence dialogs in later tests.
			FileTestEngine.FileAddingReason.Clear();
		}

		[Fact]
		public void DownloadProgressForm_saves_the_file_from_the_download_address_or_shows_the_network_error()
		{
			string folder = Media.NewFolder();
			File.WriteAllText(Path.Combine(folder, "setup.bin"), "setup");
			// The trailing slash lets the form add downloadedFileName to the address as the last
			// path segment, giving a file: URL to setup.bin.
			My.MySettings.Default["DownloadAddress"] = new Uri(folder).AbsoluteUri + "/";
			int networkErrors = 0;
			try
			{
				Media.OnUiThread(() =>
				{
					// Two network errors are expected: one for missing.bin and one for the address
					// that is not a URL.
					Func<int> answered = Media.Answer<NetworkErrorForm>(dialog => dialog.btnOk.PerformClick(), dialog => dialog.btnOk.PerformClick());
					foreach (string name in new[] { "setup.bin", "missing.bin" })
					{
						// The form reads the file name from this static field and not from its
						// constructor.
						GlobalsMod.DownloadItem.downloadedFileName = name;
						using (DownloadProgressForm download = new DownloadProgressForm(Path.Combine(folder, "saved " + name), false))
						{
							download.ShowDialog();
						}
					}
					// An address that is no URL: the download cannot start.
					My.MySettings.Default["DownloadAddress"] = "downloads/";
					using (DownloadProgressForm download = new DownloadProgressForm(Path.Combine(folder, "saved nowhere.bin"), false))
					{
						Assert.Equal(DialogResult.Cancel, download.ShowDialog());
					}
					networkErrors = answered();
				});
			}
			finally
			{
				// Reload drops the DownloadAddress set in memory so no later test downloads from
				// this folder.
				My.MySettings.Default.Reload();
			}

			Assert.Equal("setup", File.ReadAllText(Path.Combine(folder, "saved setup.bin")));
			Assert.Equal(2, networkErrors);
		}

		[Fact]
		public void DownloadProgressForm_shows_the_progress_of_a_download_under_half_a_KB_per_second()
		{
			string folder = Media.NewFolder();
			// 600 zero bytes sent in six 100-byte chunks, 300 ms apart, take about 1.8 s: 600 /
			// 1.8 ≈ 333 B/s, under half a KB per second.
			byte[] setup = new byte[600];
			// Port 0 lets the system pick a free port, which is then read back from LocalEndpoint
			// for the address.
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			Thread server = new Thread(() =>
			{
				// Sends 100 bytes every 300 ms: about 0.3 KB/s.
				try
				{
					using (TcpClient client = listener.AcceptTcpClient())
					using (NetworkStream stream = client.GetStream())
					{
						StreamReader request = new StreamReader(stream, Encoding.ASCII);
						// Reads the request headers up to the blank line before replying, so the
						// client is not answered while it is still sending.
						while (!string.IsNullOrEmpty(request.ReadLine()))
						{
						}
						// Content-Length lets the client know the download's total size and report
						// progress against it; Connection: close ends the response when the socket
						// closes.
						byte[] header = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: " + setup.Length + "\r\nConnection: close\r\n\r\n");
						stream.Write(header, 0, header.Length);
						for (int offset = 0; offset < setup.Length; offset += 100)
						{
							Thread.Sleep(300);
							stream.Write(setup, offset, 100);
						}
					}
				}
				catch (Exception)
				{
					// The download went away or the listener stopped: the assertions below tell.
				}
			});
			// A background thread cannot keep the test process alive if the download never
			// connects.
			server.IsBackground = true;
			server.Start();
			My.MySettings.Default["DownloadAddress"] = "http://127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port + "/";
			int progress = 0;
			try
			{
				Media.OnUiThread(() =>
				{
					GlobalsMod.DownloadItem.downloadedFileName = "setup.bin";
					using (DownloadProgressForm download = new DownloadProgressForm(Path.Combine(folder, "saved setup.bin"), false))
					{
						download.ShowDialog();
						// Read before disposing: once all 600 bytes have arrived, the bar has to
						// stand at 100.
						progress = download.pbarDownloadStatus.Value;
					}
				});
			}
			finally
			{
				My.MySettings.Default.Reload();
				// Stopping the listener unblocks a server thread still waiting in AcceptTcpClient,
				// and its catch swallows the resulting exception.
				listener.Stop();
			}

			Assert.Equal(setup.Length, new FileInfo(Path.Combine(folder, "saved setup.bin")).Length);
			Assert.Equal(100, progress);
		}
	}
}
