/*
 * Tests the rules VerifyFile's job rests on. MediaFileValidator's file checks return 1 to pass and
 * 2 to reject, and put the reason into globals. The XmlManager step script is walked with chosen
 * results, including a custom script loaded by swapping the resource manager. Mpeg2HeaderReader is
 * checked against a clip made by ffmpeg, and the MediaInfo wrapper against a WAV with a non-ASCII
 * name.
 */
using System.Collections.Generic;
using System.IO;
using MediaCompatibility;
using MessageCatalog;
using TestEngine.MediaInfoLib;
using Xunit;

namespace TestEngine.Tests
{
	/// <summary>
	/// The rules that VerifyFile's job rests on: the file checks, the step script's walk, the
	/// MPEG-2 header reader and the MediaInfo wrapper.
	/// </summary>
	public class RuleTests
	{
		/// <summary>
		/// The checks read the product and the test mode from GlobalsMod, so both are set before
		/// the validator is made; it is built on the UI thread like the engine's other forms.
		/// </summary>
		private static MediaFileValidator Validator(string path, ProductName product, FileTestMode mode)
		{
			GlobalsMod.TestForApp = product;
			GlobalsMod.TestMode = mode;
			MediaFileValidator validator = null;
			Media.OnUiThread(() => validator = new MediaFileValidator(path, (int)product, GlobalsMod.MediaFileFormats.None));
			return validator;
		}

		/// <summary>
		/// A rejection is result 2, with the reason enum in LastError and its message text in
		/// ErrorArguments[2].
		/// </summary>
		private static void AssertRejected(int result, GlobalsMod.ErrorMessage reason, string reasonText)
		{
			Assert.Equal(2, result);
			Assert.Equal(reason, GlobalsMod.LastError);
			Assert.Equal(reasonText, GlobalsMod.ErrorArguments[2]);
		}

		[Fact]
		public void File_checks_pass_a_readable_file_and_reject_a_missing_an_empty_and_an_unreadable_one()
		{
			string folder = Media.NewFolder();
			MediaFileValidator wav = Validator(Media.Wav(folder, "tone.wav"), ProductName.DMCP, FileTestMode.AudioVideo);
			Assert.Equal(new[] { 1, 1, 1 }, new[] { wav.CheckFileLocation(), wav.CheckFileNotEmpty(), wav.CheckFileAccessible() });

			AssertRejected(Validator(Path.Combine(folder, "missing.wav"), ProductName.DMCP, FileTestMode.AudioVideo).CheckFileLocation(),
				GlobalsMod.ErrorMessage.InvalidPath, Messages.InvalidPath());

			string empty = Path.Combine(folder, "empty.wav");
			File.WriteAllBytes(empty, new byte[0]);
			AssertRejected(Validator(empty, ProductName.DMCP, FileTestMode.AudioVideo).CheckFileNotEmpty(),
				GlobalsMod.ErrorMessage.InvalidFileSize, Messages.InvalidFileSize());
			// In Data mode CheckFileNotEmpty passes an empty file.
			Assert.Equal(1, Validator(empty, ProductName.DMCP, FileTestMode.Data).CheckFileNotEmpty());

			// A folder named like a WAV exists and so passes the location check, but cannot be
			// opened as a file, which CheckFileAccessible reports as AccessDenied.
			string unreadable = Directory.CreateDirectory(Path.Combine(folder, "folder.wav")).FullName;
			AssertRejected(Validator(unreadable, ProductName.DMCP, FileTestMode.AudioVideo).CheckFileAccessible(),
				GlobalsMod.ErrorMessage.AccessDenied, Messages.AccessDenied());
		}

		[Fact]
		public void File_names_may_have_107_characters_for_DAP_data_and_260_elsewhere_but_any_length_in_data_mode()
		{
			string folder = Media.NewFolder();
			// Path.Combine keeps the file name itself at exactly length characters, for example
			// Name(107) is 103 'a's plus ".wav".
			string Name(int length) => Path.Combine(folder, new string('a', length - 4) + ".wav");

			Assert.Equal(1, Validator(Name(107), ProductName.DAP, FileTestMode.Data).CheckFileNameLength());
			AssertRejected(Validator(Name(108), ProductName.DAP, FileTestMode.Data).CheckFileNameLength(),
				GlobalsMod.ErrorMessage.InvalidNameLengthDAP, Messages.InvalidNameLength());
			Assert.Equal(1, Validator(Name(260), ProductName.DMCP, FileTestMode.AudioVideo).CheckFileNameLength());
			AssertRejected(Validator(Name(261), ProductName.DMCP, FileTestMode.AudioVideo).CheckFileNameLength(),
				GlobalsMod.ErrorMessage.InvalidNameLength, Messages.InvalidNameLength());
			// 261 characters pass for DMCP in Data mode, but 108 fail for DAP in Data mode.
			Assert.Equal(1, Validator(Name(261), ProductName.DMCP, FileTestMode.Data).CheckFileNameLength());
		}

		/// <summary>
		/// Walks the step script as the engine does: each step's result picks the next step, and a
		/// command ends the walk.
		/// </summary>
		private static string Walk(params int[] results)
		{
			XmlManager script = new XmlManager();
			// The first name comes before any result, so the trail always begins with the script's
			// first step.
			List<string> trail = new List<string> { script.GetNextFunctionName() };
			script.CommandCalled += (sender, e) => trail.Add(e.Command);
			foreach (int result in results)
			{
				// ProcessCase returns FunctionSuccess when the result leads to another step; a
				// case that ends in a command raises CommandCalled instead, and that command
				// closes the trail.
				if (script.ProcessCase(result) == XmlManager.CaseOutcome.FunctionSuccess)
				{
					trail.Add(script.GetNextFunctionName());
				}
			}
			return string.Join(" > ", trail);
		}

		[Fact]
		public void Step_script_leads_passed_checks_to_File_pass_and_failed_ones_through_ShowMoreInfo()
		{
			Assert.Equal("CheckFileLocation > CheckFileNameLength > CheckFileNotEmpty > CheckFileAccessible > CheckAudioServiceStatus"
				+ " > AnalyzeMediaFile > LoadMediaInfo > File pass", Walk(1, 1, 1, 1, 1, 1, 1));
			Assert.Equal("CheckFileLocation > ShowMoreInfo > File fail", Walk(2, 1));
			Assert.Equal("CheckFileLocation > CheckFileNameLength > ShowMoreInfo > File abort", Walk(1, 2, 2));
			// Trace: CheckAudioServiceStatus gives 2 and goes to ShowMoreInfo, 4 goes on to
			// AnalyzeMediaFile, 2 goes back to ShowMoreInfo, 3 goes on to LoadMediaInfo, and 1
			// ends in File pass.
			Assert.Equal("CheckFileLocation > CheckFileNameLength > CheckFileNotEmpty > CheckFileAccessible > CheckAudioServiceStatus"
				+ " > ShowMoreInfo > AnalyzeMediaFile > ShowMoreInfo > LoadMediaInfo > File pass", Walk(1, 1, 1, 1, 2, 4, 2, 3, 1));

			// A case with nextTestName goes on at the start of that other sequence.
			string scripts = Media.NewFolder();
			using (System.Resources.ResourceWriter writer = new System.Resources.ResourceWriter(Path.Combine(scripts, "script.resources")))
			{
				writer.AddResource("32018", "<TestSequences StartSequence=\"VerifyFile\"><TestSequences>"
					+ "<start startSequence=\"VerifyFile\"><test sequenceName=\"Start\"><case result=\"1\" callFunc=\"CheckFileLocation\" /></test>"
					+ "<test sequenceName=\"CheckFileLocation\"><case result=\"1\" do=\"File pass\" /><case result=\"2\" callFunc=\"ShowMoreInfo\" nextTestName=\"Rejected\" /></test></start>"
					+ "<start startSequence=\"Rejected\"><test sequenceName=\"Start\"><case result=\"1\" callFunc=\"ShowMoreInfo\" /></test>"
					+ "<test sequenceName=\"ShowMoreInfo\"><case result=\"1\" do=\"File fail\" /></test></start>"
					+ "</TestSequences></TestSequences>");
			}
			// XmlManager reads its script through the resource manager cached in the private
			// static resourceMan field. Swapping that field for a file-based manager makes it read
			// the script written above, and the shipped one is restored in finally.
			System.Reflection.FieldInfo store = typeof(Properties.LocalizedResources).GetField("resourceMan", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static);
			object shipped = store.GetValue(null);
			store.SetValue(null, System.Resources.ResourceManager.CreateFileBasedResourceManager("script", scripts, null));
			try
			{
				// Result 2 on CheckFileLocation calls ShowMoreInfo and moves on to the Rejected
				// sequence, where result 1 on ShowMoreInfo gives File fail.
				Assert.Equal("CheckFileLocation > ShowMoreInfo > File fail", Walk(2, 1));
			}
			finally
			{
				store.SetValue(null, shipped);
			}
		}

		[Fact]
		public void Mpeg2Header_reads_size_rate_bitrate_duration_and_frames_of_a_transport_stream()
		{
			string folder = Media.NewFolder();
			string clip = Path.Combine(folder, "clip.ts");
			// 2 s at 25 frames per second gives the 50 frames asserted below; 800k sets the
			// bitrate that is read back as 800.
			Media.Ffmpeg("-f lavfi -i testsrc=size=320x240:rate=25 -t 2 -c:v mpeg2video -b:v 800k -maxrate 800k -bufsize 400k \"" + clip + "\"");

			Assert.True(Mpeg2HeaderReader.Parse(clip));
			Assert.Equal(new object[] { 320, 240, 25.0, 800, 2.0, 50 }, new object[]
			{
				Mpeg2HeaderReader.MpegWidth, Mpeg2HeaderReader.MpegHeight, Mpeg2HeaderReader.MpegFrameRate,
				Mpeg2HeaderReader.MpegBitrate, Mpeg2HeaderReader.MpegDuration, Mpeg2HeaderReader.MpegFrames
			});
			// A WAV is no transport stream, so Parse throws rather than returning false.
			Assert.Throws<InvalidDataException>(() => Mpeg2HeaderReader.Parse(Media.Wav(folder, "tone.wav")));
		}

		[Fact]
		public void MediaInfo_reads_a_file_with_a_non_ASCII_name_and_fails_to_open_a_missing_one()
		{
			string folder = Media.NewFolder();
			MediaInfo info = new MediaInfo();
			// Open returns 1 on success and 0 on failure. The non-ASCII name checks that the path
			// reaches the library intact.
			Assert.Equal(1, info.Open(Media.Wav(folder, "tône é.wav")));
			// Duration is in milliseconds: 16000 data bytes at 16000 bytes per second is 1 s, so
			// "1000".
			Assert.Equal(new object[] { "Wave", "1000", 1 }, new object[]
			{
				info.Get(StreamKind.General, 0, "Format"), info.Get(StreamKind.General, 0, "Duration"), info.CountGet(StreamKind.Audio)
			});
			// Closing releases the file before the same instance tries to open the missing one.
			info.Close();
			Assert.Equal(0, info.Open(Path.Combine(folder, "missing.wav")));
		}
	}
}
