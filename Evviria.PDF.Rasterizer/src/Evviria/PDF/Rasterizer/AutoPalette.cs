using System;

namespace Evviria.PDF.Rasterizer
{
	/// <summary>
	/// Settings for auto-generated palette
	/// </summary>
	/// <remarks>
	///<b> Members of this class are not thread safe. </b> 
	/// </remarks>
	public class AutoPalette : Palette
	{
		#region Defines the maximum palette size
		/// <summary>
		/// Defaults to the largest allowed size, so an unset palette may use all 256 entries.
		/// </summary>
		private Int32 m_nMaxPaletteSize = 256;
		/// <summary>
		/// Defines the quantization algorithm used to build the palette.
		/// </summary>
		public QuantizationAlgorithm QuantizationAlgorithm { get; set; }

		/// <summary>
		/// Defines the maximum palette size. Range: [1 - 256].
		/// </summary>
		public int MaxPaletteSize
		{
			get
			{
				return m_nMaxPaletteSize;
			}
			set
			{
				// Out-of-range values throw and keep the previous size; for example, 0 and 257 are
				// rejected, while 1 and 256 are accepted.
				if (value >= 1 && value <= 256)
				{
					m_nMaxPaletteSize = value;
				}
				else
				{
					throw new PdfRasterizerException("Invalid palette size.");
				}
			}
		}
		#endregion

		internal override PdfRasterizerAssignment Assignment
		{
			get { return PdfRasterizerAssignment.Assigned; }
		}

		internal override PaletteBuilder CreateBuilder()
		{
			return new MedianCutPaletteBuilder(m_nMaxPaletteSize);
		}
	}
}
