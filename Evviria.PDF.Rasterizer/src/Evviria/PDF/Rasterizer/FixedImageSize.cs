using System;
using System.Drawing;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// An image of a fixed size; the page is stretched to it, whatever the page size.
	/// </summary>
	public class FixedImageSize : ImageSize
	{
		private float width;
		private float height;

		/// <summary>
		/// Creates a fixed image size.
		/// </summary>
		/// <param name="width">Width in pixels.</param>
		/// <param name="height">Height in pixels.</param>
		public FixedImageSize(float width, float height)
		{
			this.width = width;
			this.height = height;
		}

		internal override Size GetSize()
		{
			return new Size((int)Math.Round(width), (int)Math.Round(height));
		}
	}
}
