using System;
using System.Collections.Generic;
using System.IO;
using ErrorReporter;
using MessageCatalog;
using Xunit;

namespace TestEngine.Tests
{
	public class VerifyFileTests
	{
		/// <summary>
		/// The add-file callback that VerifyFile calls for each accepted file.
		/// </summary>
		public class Added
		{
			public readonly List<string> Names = new List<string>();

			public void Invoke(ref GlobalsMod.MediaInfoRecord record)
			{
				Names.Add(record.Name);
			}
		}

		[Fact]
		public void VerifyFile_skips_each_rejected_file_with_its_reason_and_completes()
		{
			string folder = Media.NewFolder();
			string[] files =
			{
				Media.Wav(folder, "tone.wav"),
				Media.Wav(folder, "empty.wav"),
				Path.Combine(folder, "missing.wav")
			};
			File.WriteAllBytes(files[1], new byte[0]);
			List<string> skipped = new List<string>();
			List<GlobalsMod.Result> completions = new List<GlobalsMod.Result>();
			Added added = new Added();

			Media.OnUiThread(() =>
			{
				using (FileTestEngine engine = new FileTestEngine(new BugReporter(), true))
				{
					engine.ShowMoreInfo = false;
					engine.FileSkipped += (sender, e) => skipped.Add(Path.GetFileName(e.FileName) + ": " + e.SkipReason);
					engine.FileAddingCompletion += (sender, e) => completions.Add(e.AddingResult);
					Assert.True(engine.VerifyFile(ProductName.DMCP, files, added, IntPtr.Zero, MediaTestMode.MediaInfoAndDirectshow, FileTestMode.AudioVideo));
					Assert.Equal(TestStatus.TestCompleted, engine.TestingStatus);
				}
			});

			// The WAV's streams are read through MediaInfo fields whose names are hidden strings
			// (the stand-in gives their ids), so MediaInfo finds no stream in it.
			Assert.Equal(new[]
			{
				"tone.wav: " + Messages.InvalidAudioVideoStreams(),
				"empty.wav: " + Messages.InvalidFileSize(),
				"missing.wav: " + Messages.InvalidPath()
			}, skipped);
			Assert.Empty(added.Names);
			Assert.Equal(GlobalsMod.Result.Accept, Assert.Single(completions));
		}
	}
}
