using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;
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
		/// Runs action on a new STA thread (the thread of the engine's dialogs) and rethrows what
		/// it throws.
		/// </summary>
		internal static void OnUiThread(Action action)
		{
			Exception error = null;
			Thread thread = new Thread(() =>
			{
				try
				{
					action();
				}
				catch (Exception ex)
				{
					error = ex;
				}
			});
			thread.SetApartmentState(ApartmentState.STA);
			thread.Start();
			Assert.True(thread.Join(TimeSpan.FromMinutes(2)), "the UI thread did not finish");
			if (error != null)
			{
				throw new Exception("UI thread failed", error);
			}
		}
	}
}
