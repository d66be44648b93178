using System;
using System.Runtime.CompilerServices;

namespace TestEngine
{
	/// <summary>
	/// Useful known Class Ids that are instantiated via OLE Automation
	/// </summary>
	public sealed class ClassId
	{
		#region Public objects
		/// <summary>
		/// MPEG video and audio decoder
		/// </summary>
		public static readonly Guid GPLMpegDecoder = new Guid("{9BE31822-FDAD-461B-AD51-BE1D1C159921}");

		/// <summary>
		/// AC3 Audio only decoder
		/// </summary>
		public static readonly Guid AC3Decoder = new Guid("{E1F1A0B9-BEE8-4964-B10D-BAAADE14A586}");

		/// <summary>
		/// Dicas AMR audio decoder
		/// </summary>
		public static readonly Guid DecoderDicasAMR = new Guid("{87a2e217-7e38-40c9-9a16-65ca146379f0}");
		
		/// <summary>
		/// Class id for Dicas MPEG4 Dicas Video Decoder directshow filter
		/// </summary>
		public static readonly Guid DicasMpeg4VideoDecoder = new Guid("{059998F5-A4E4-4af1-8783-A999C21279F8}");

		/// <summary>
		/// Class id for Dicas MPEG4 Dicas Audio Decoder directshow filter
		/// </summary>
		public static readonly Guid DicasMpeg4AudioDecoder = new Guid("{EFF005F4-B3CF-4b69-A8AA-C5F6CD6E75E2}");	
		#endregion
		
		#region Private methods

		/// <summary>
		/// The private constructor stops instances; the class only holds static class ids and the
		/// factory method.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private ClassId()
		{
		}
		#endregion
		
		#region Public methods
		
		/// <summary>
		/// Returns a new object from a guid representing it
		/// </summary>
		/// <param name="id">A valid class id</param>
		/// <returns>The new object, or null if it could not be created</returns>
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static object COCreateInstance(Guid id)
		{
			object functionReturnValue = null;

			try
			{
				// Type.GetTypeFromCLSID does not check the registry, so an unregistered class id
				// only fails here, inside CreateInstance, and is caught below.
				functionReturnValue = Activator.CreateInstance(Type.GetTypeFromCLSID(id));
			}
			catch (Exception)
			{
				// Any failure, such as a decoder that is not installed, yields null rather than an
				// exception, so callers must test the result before use.
				return null;
			}

			return functionReturnValue;
		}
		#endregion
	}

}
