/*
 * Reads the leading options into a product, a media mode, a file mode and a show-more-info flag,
 * and treats every remaining argument as a file. It then runs one FileTestEngine over all the
 * files and prints what its events report. Options must come before the files. The process returns
 * 2 on an unknown option or when no files are given, and 0 otherwise.
 */
using System;
using System.Linq;
using ErrorReporter;
using TestEngine;

namespace TestEngineExample
{
	/// <summary>
	/// Checks media files the way a host program adds them:
	/// TestEngineExample.exe [--product DMCP|DAP|TELVOZO|MSR|DMC] [--media MediaInfoAndDirectshow|Directshow|Data]
	///   [--files AudioVideo|AudioOnly|VideoOnly|Data] [--no-more-info] file...
	/// Prints each accepted file's record, each skipped file with its reason, and the completion.
	/// </summary>
	internal static class Program
	{
		/// <summary>
		/// The main thread runs in a single-threaded apartment, which Windows Forms and
		/// apartment-threaded COM objects created on that thread expect.
		/// </summary>
		[STAThread]
		private static int Main(string[] args)
		{
			ProductName product = ProductName.DMCP;
			MediaTestMode mediaMode = MediaTestMode.MediaInfoAndDirectshow;
			FileTestMode fileMode = FileTestMode.AudioVideo;
			bool showMoreInfo = true;
			int i = 0;
			// Consumes arguments for as long as they start with "--". A value option reads the
			// next argument through ++i, so a missing value throws IndexOutOfRangeException, and a
			// name the enum lacks makes Enum.Parse throw ArgumentException.
			for (; i < args.Length && args[i].StartsWith("--", StringComparison.Ordinal); i++)
			{
				switch (args[i])
				{
					case "--product": product = (ProductName)Enum.Parse(typeof(ProductName), args[++i]); break;
					case "--media": mediaMode = (MediaTestMode)Enum.Parse(typeof(MediaTestMode), args[++i]); break;
					case "--files": fileMode = (FileTestMode)Enum.Parse(typeof(FileTestMode), args[++i]); break;
					case "--no-more-info": showMoreInfo = false; break;
					default: Console.Error.WriteLine("unknown option " + args[i]); return 2;
				}
			}
			// Everything from the first non-option onward is a file: for "--media Data a.avi
			// b.wav" the loop ends with i at 2, and files holds the two names.
			string[] files = args.Skip(i).ToArray();
			if (files.Length == 0)
			{
				Console.Error.WriteLine("usage: TestEngineExample.exe [--product P] [--media M] [--files F] [--no-more-info] file...");
				return 2;
			}
			using (FileTestEngine engine = new FileTestEngine(new BugReporter(), true))
			{
				engine.ShowMoreInfo = showMoreInfo;
				engine.FileSkipped += (sender, e) => Console.WriteLine("skipped: {0}: {1}", e.FileName, e.SkipReason);
				// files.Length counts every name given, including the ones reported as skipped.
				engine.FileAddingCompletion += (sender, e) => Console.WriteLine("completed: {0}, {1} of {2} file(s) added", e.AddingResult, engine.FilesAdded, files.Length);
				engine.ShowErrorReport += (sender, e) => Console.WriteLine("error report: {0}: {1}", e.ErrorForm, e.ErrorException);
				engine.CloseApplication += (sender, e) => Console.WriteLine("close application");
				// These two events are static, so their handlers attach to the class rather than
				// to this engine instance.
				FileTestEngine.ShowHelper += (sender, e) => Console.WriteLine("help requested");
				FileTestEngine.EnableWarningMessageButton += (sender, e) => Console.WriteLine("warning message button enabled: {0}", e.IsToEnable);
				engine.VerifyFile(product, files, new RecordPrinter(), IntPtr.Zero, mediaMode, fileMode);
			}
			return 0;
		}
	}

	/// <summary>
	/// The add-file callback: the engine calls Invoke with each accepted file's record.
	/// </summary>
	public class RecordPrinter
	{
		public void Invoke(ref GlobalsMod.MediaInfoRecord record)
		{
			Console.WriteLine("accepted: {0}: type {1}, duration {2} ({3} s), streams {4}, video {5}, audio {6}, codec {7}",
				record.Path, record.MediaType, record.Duration, record.DurationInSecond, record.StreamType, record.Video, record.Audio, record.CodecName);
		}

		public void Invoke(ref GlobalsMod.DataInfoRecord record)
		{
			Console.WriteLine("accepted: {0}: {1} bytes, type {2}, modified {3:u}", record.Path, record.Size, record.FileType, record.ModifiedDate);
		}
	}
}
