using Microsoft.Win32.SafeHandles;

#pragma warning disable 1591   // Missing comments warning disable
namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Abstract base class for all palette classes.
	/// </summary>
	/// <remarks>
	///<b> Members of this class are not thread safe. </b> 
	/// </remarks>
	public abstract class Palette
	{
		/// <summary>
		/// Each concrete palette supplies its own assignment state; AutoPalette always reports
		/// Assigned.
		/// </summary>
		internal abstract PdfRasterizerAssignment Assignment { get; }

		/// <summary>
		/// Creates the builder that maps the page's colours to this palette.
		/// </summary>
		internal abstract PaletteBuilder CreateBuilder();

		/// <summary>
		/// This creates a <see cref="WebPalette">WebPalette</see> object.
		/// </summary>
		/// <returns> A pointer to this object.</returns>
		public static WebPalette WebPalette
		{
			// Every read builds a new instance, so two reads never return the same object.
			get { return new WebPalette(); }
		}
		/// <summary>
		/// This creates a <see cref="WindowsPalette">WindowsPalette</see> object.
		/// </summary>
		/// <returns> A pointer to this object.</returns>
		public static WindowsPalette WindowsPalette
		{
			get { return new WindowsPalette(); }
		}

		public Palette()
		{
		}
	}
}
