using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.VisualBasic.Devices;

namespace TestEngine
{
	/// <summary>
	/// Visual Basic's My.Computer and My.Application for this library.
	/// </summary>
	internal static class SystemInfoHost
	{
		internal static readonly Computer Computer = new Computer();

		internal static readonly ApplicationBase Application = new ApplicationBase();
	}
}
