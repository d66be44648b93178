using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using TestEngine;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TestEngine.Tests
{
	/// <summary>
	/// Files the tests make, and a thread for the engine's forms.
	/// </summary>
	internal static class Media
	{
		internal static string NewFolder()
		{
			string folder = Path.Combine(Path.GetTempPath(), "TestEngine.Tests", Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			GlobalsMod.Culture = CultureInfo.InvariantCulture;
			return folder;
		}

		/// <summary>
		/// A one-second 8 kHz 16-bit mono PCM WAV file of silence.
		/// </summary>
		internal static string Wav(string folder, string name)
		{
			string path = Path.Combine(folder, name);
			byte[] samples = new byte[16000];
			using (BinaryWriter writer = new BinaryWriter(File.Create(path)))
			{
				writer.Write(Encoding.ASCII.GetBytes("RIFF"));
				writer.Write(36 + samples.Length);
				writer.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
				writer.Write(16);
				writer.Write((short)1);
				writer.Write((short)1);
				writer.Write(8000);
				writer.Write(16000);
				writer.Write((short)2);
				writer.Write((short)16);
				writer.Write(Encoding.ASCII.GetBytes("data"));
				writer.Write(samples.Length);
				writer.Write(samples);
			}
			return path;
		}

		internal static void Ffmpeg(string arguments)
		{
			using (Process ffmpeg = Process.Start(new ProcessStartInfo("ffmpeg", "-v error -y " + arguments) { UseShellExecute = false }))
			{
				ffmpeg.WaitForExit();
				Assert.Equal(0, ffmpeg.ExitCode);
			}
		}

		/// <summary>
		/// From a timer on the calling (UI) thread, takes each next step on the next dialog of type
		/// T that shows; returns the number of dialogs answered.
		/// </summary>
		internal static Func<int> Answer<T>(params Action<T>[] steps) where T : Form
		{
			int answered = 0;
			T last = null;
			System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 };
			timer.Tick += (sender, e) =>
			{
				foreach (Form form in Application.OpenForms)
				{
					if (form is T dialog && dialog.Visible && dialog != last && answered < steps.Length)
					{
						last = dialog;
						steps[answered++](dialog);
						break;
					}
				}
			};
			timer.Start();
			return () => answered;
		}

		private static readonly BlockingCollection<Action> UiWork = StartUiThread();

		/// <summary>
		/// One STA thread for all the tests' forms: Mono's Windows Forms keeps posting to the first
		/// thread that showed them.
		/// </summary>
		private static BlockingCollection<Action> StartUiThread()
		{
			BlockingCollection<Action> work = new BlockingCollection<Action>();
			Thread thread = new Thread(() =>
			{
				foreach (Action action in work.GetConsumingEnumerable())
				{
					action();
				}
			});
			thread.IsBackground = true;
			thread.SetApartmentState(ApartmentState.STA);
			thread.Start();
			return work;
		}

		/// <summary>
		/// Runs action on the UI thread and rethrows what it throws.
		/// </summary>
		internal static void OnUiThread(Action action)
		{
			Exception error = null;
			using (ManualResetEventSlim done = new ManualResetEventSlim())
			{
				UiWork.Add(() =>
				{
					try
					{
						action();
					}
					catch (Exception ex)
					{
						error = ex;
					}
					done.Set();
				});
				Assert.True(done.Wait(TimeSpan.FromMinutes(2)), "the UI thread did not finish");
			}
			if (error != null)
			{
				throw new Exception("UI thread failed", error);
			}
		}
	}
}
