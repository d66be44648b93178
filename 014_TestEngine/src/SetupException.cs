using System;

namespace TestEngine
{
	/// <summary>
	/// A setup program for a missing component failed or could not be run.
	/// </summary>
	[Serializable]
	public class SetupException : Exception
	{
		public SetupException(string message) : base(message)
		{
		}
	}
}
