using System;
using System.IO;

namespace TestEngine
{
	/// <summary>
	/// What Mpeg2Header read: duration in seconds, bitrate in kbit/s, frames per second, picture
	/// size and number of frames.
	/// </summary>
	internal class Mpeg2VideoInfo
	{
		public double Duration { get; internal set; }

		public int Bitrate { get; internal set; }

		public double FrameRate { get; internal set; }

		public int Width { get; internal set; }

		public int Height { get; internal set; }

		public int Frames { get; internal set; }
	}

	/// <summary>
	/// Reads the headers of an MPEG-2 program or transport stream: the first video sequence header
	/// gives size, frame rate and bitrate, and the video time stamps (PTS) at the file's start and
	/// end give the duration.
	/// </summary>
	internal class Mpeg2Header
	{
		private const int ScanLength = 1 << 20;

		private static readonly double[] FrameRates = { 0, 24000 / 1001.0, 24, 25, 30000 / 1001.0, 30, 50, 60000 / 1001.0, 60 };

		private readonly string fileName;

		public Mpeg2Header(string fileName)
		{
			this.fileName = fileName;
			VideoInfo = new Mpeg2VideoInfo();
		}

		public Mpeg2VideoInfo VideoInfo { get; private set; }

		/// <summary>
		/// Fills VideoInfo; throws InvalidDataException when the file has no video sequence header.
		/// </summary>
		public void Parse()
		{
			byte[] head;
			byte[] tail;
			using (FileStream file = File.OpenRead(fileName))
			{
				head = ReadAt(file, 0);
				tail = ReadAt(file, Math.Max(0, file.Length - ScanLength));
			}
			int header = Find(head, 0xB3);
			if (header < 0 || header + 12 > head.Length)
			{
				throw new InvalidDataException("No MPEG video sequence header in " + fileName);
			}
			VideoInfo.Width = (head[header + 4] << 4) | (head[header + 5] >> 4);
			VideoInfo.Height = ((head[header + 5] & 0x0F) << 8) | head[header + 6];
			int frameRateCode = head[header + 7] & 0x0F;
			VideoInfo.FrameRate = frameRateCode < FrameRates.Length ? FrameRates[frameRateCode] : 0;
			int bitRateValue = (head[header + 8] << 10) | (head[header + 9] << 2) | (head[header + 10] >> 6);
			VideoInfo.Bitrate = (int)(bitRateValue * 400L / 1000);
			long first = TimeStamp(head, Math.Min);
			long last = TimeStamp(tail, Math.Max);
			if (first >= 0 && last >= first)
			{
				// The last time stamp starts the last frame, which lasts one frame more.
				VideoInfo.Duration = (last - first) / 90000.0 + (VideoInfo.FrameRate > 0 ? 1 / VideoInfo.FrameRate : 0);
				VideoInfo.Frames = (int)Math.Round(VideoInfo.Duration * VideoInfo.FrameRate);
			}
		}

		private static byte[] ReadAt(FileStream file, long offset)
		{
			file.Seek(offset, SeekOrigin.Begin);
			byte[] buffer = new byte[Math.Min(ScanLength, file.Length - offset)];
			int read = 0;
			while (read < buffer.Length)
			{
				int count = file.Read(buffer, read, buffer.Length - read);
				if (count == 0)
				{
					break;
				}
				read += count;
			}
			return buffer;
		}

		private static int Find(byte[] data, int startCode)
		{
			for (int i = 0; i + 3 < data.Length; i++)
			{
				if (data[i] == 0 && data[i + 1] == 0 && data[i + 2] == 1 && data[i + 3] == startCode)
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// Combines (with pick) the PTS of every video PES header in data; -1 when there is none.
		/// </summary>
		private static long TimeStamp(byte[] data, Func<long, long, long> pick)
		{
			long result = -1;
			for (int i = 0; i + 14 <= data.Length; i++)
			{
				if (data[i] == 0 && data[i + 1] == 0 && data[i + 2] == 1 && (data[i + 3] & 0xF0) == 0xE0
					&& (data[i + 6] & 0xC0) == 0x80 && (data[i + 7] & 0x80) != 0)
				{
					long pts = ((long)(data[i + 9] >> 1) & 7) << 30 | (long)data[i + 10] << 22 | (long)(data[i + 11] >> 1) << 15
						| (long)data[i + 12] << 7 | (long)(data[i + 13] >> 1);
					result = result < 0 ? pts : pick(result, pts);
				}
			}
			return result;
		}
	}
}
