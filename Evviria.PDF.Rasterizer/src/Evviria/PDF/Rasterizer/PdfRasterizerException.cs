/*
 * Defines the serializable exception raised by the rasterizer, for example when a palette size is
 * set outside 1 to 256.
 */
using System;
using System.Security.Permissions;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Exception class raised from Rasterizer library.
	/// </summary>
	[Serializable]
	public class PdfRasterizerException : Exception
	{
		#region Constructors


		internal PdfRasterizerException(string message, Exception inner)
			: base(message, inner)
		{
		}

		internal PdfRasterizerException(string message)
			: base(message)
		{
		}

		#endregion

	}
}
