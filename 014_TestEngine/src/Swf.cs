using System.IO;

namespace TestEngine
{
	/// <summary>
	/// A Flash (SWF) file's header: "FWS" starts an uncompressed file, "CWS" (zlib) and "ZWS"
	/// (LZMA) a compressed one.
	/// </summary>
	internal class Swf
	{
		private readonly string signature;

		public Swf(string fileName)
		{
			using (BinaryReader reader = new BinaryReader(File.OpenRead(fileName)))
			{
				signature = new string(reader.ReadChars(3));
			}
		}

		public bool IsCompressed
		{
			get { return signature == "CWS" || signature == "ZWS"; }
		}
	}
}
