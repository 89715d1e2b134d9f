using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Renders the first page of a PDF document into an image file.
	/// </summary>
	/// <remarks>
	/// Loading and drawing run one at a time in a process: PDFium takes one caller at a time, and
	/// the requests of a web page draw into the same file.
	/// </remarks>
	public class PdfRasterizer
	{
		/// <summary>
		/// The file's bytes: PDFium reads them from memory, so paths go through managed file I/O.
		/// </summary>
		private byte[] data;

		/// <summary>
		/// Held while PDFium is used and while an image file is written.
		/// </summary>
		private static readonly object drawLock = new object();

		/// <summary>
		/// Loads a PDF document from a file.
		/// </summary>
		/// <param name="filePath">Path of the PDF file.</param>
		/// <exception cref="PdfRasterizerException">The file is missing or is not a PDF.</exception>
		public PdfRasterizer(string filePath)
		{
			try
			{
				data = File.ReadAllBytes(filePath);
			}
			catch (IOException ex)
			{
				throw new PdfRasterizerException("Cannot read the file " + filePath + ".", ex);
			}
			GCHandle handle;
			lock (drawLock)
			{
				Pdfium.FPDF_CloseDocument(Open(out handle));
				handle.Free();
			}
		}

		/// <summary>
		/// Draws the first page, stretched to the image size, into a file.
		/// </summary>
		/// <param name="fileName">Path of the image file to write.</param>
		/// <param name="imageFormat">The image file format.</param>
		/// <param name="imageSize">The image size.</param>
		public void Draw(string fileName, ImageFormat imageFormat, ImageSize imageSize)
		{
			lock (drawLock)
			{
				Bitmap bitmap;
				GCHandle handle;
				IntPtr document = Open(out handle);
				try
				{
					IntPtr page = Pdfium.FPDF_LoadPage(document, 0);
					if (page == IntPtr.Zero)
					{
						throw new PdfRasterizerException("The document has no pages.");
					}
					Size size = imageSize.GetSize();
					bitmap = Pdfium.RenderPage(page, size.Width, size.Height, 0, imageFormat.RenderFlags);
					Pdfium.FPDF_ClosePage(page);
				}
				finally
				{
					Pdfium.FPDF_CloseDocument(document);
					handle.Free();
				}
				// libgdiplus does not map MONO_IOMAP paths, so images are saved through a stream.
				using (bitmap)
				using (FileStream stream = new FileStream(fileName, FileMode.Create))
				{
					imageFormat.Write(bitmap, stream);
				}
			}
		}

		/// <summary>
		/// Opens the document from the pinned bytes; the handle must be freed after closing it.
		/// </summary>
		private IntPtr Open(out GCHandle handle)
		{
			Pdfium.EnsureInitialized();
			handle = GCHandle.Alloc(data, GCHandleType.Pinned);
			IntPtr document = NativeMethods.FPDF_LoadMemDocument(handle.AddrOfPinnedObject(), data.Length, null);
			if (document == IntPtr.Zero)
			{
				handle.Free();
				throw new PdfRasterizerException("The file is not a PDF document (PDFium error " + Pdfium.FPDF_GetLastError() + ").");
			}
			return document;
		}
	}
}
