using System;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// PDFium calls only the Rasterizer uses; the shared ones are in Evviria.PDF.Pdfium.
	/// </summary>
	internal static class NativeMethods
	{
		[DllImport("pdfium")]
		internal static extern IntPtr FPDF_LoadMemDocument(IntPtr dataBuffer, int size, [MarshalAs(UnmanagedType.LPStr)] string password);
	}
}
