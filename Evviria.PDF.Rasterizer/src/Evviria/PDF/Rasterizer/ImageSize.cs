using System.Drawing;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Abstract base class for the sizes of rendered images.
	/// </summary>
	public abstract class ImageSize
	{
		/// <summary>
		/// The image size in pixels.
		/// </summary>
		internal abstract Size GetSize();
	}
}
