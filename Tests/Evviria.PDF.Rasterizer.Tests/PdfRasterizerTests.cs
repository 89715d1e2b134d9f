/*
 * Builds a one-page PDF on disk from a raw content stream, runs PdfRasterizer over it into a
 * fixed-size image, and loads the image back as a Bitmap to check its size, pixel format, palette
 * and pixel colours. MakePdf and Draw share the per-test temporary folder and reuse the same two
 * file names, and each test draws only once. The cases cover RGB PNG, indexed PNG with a user
 * palette, GIF with the web, Windows and automatic palettes, anti-aliasing, the range of
 * AutoPalette.MaxPaletteSize and the exception for bad input.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using Evviria.PDF.Rasterizer;
using Xunit;
using PixelFormat = System.Drawing.Imaging.PixelFormat;

public class PdfRasterizerTests : IDisposable
{
	// Page content, 200 by 200 points: red and blue squares below, white above; a grey page; black text.
	private const string Squares = "1 0 0 rg 0 0 100 100 re f 0 0 1 rg 100 0 100 100 re f ";
	/// <summary>
	/// The operator "0.4 g" sets the fill to grey 0.4, which is 102 in each 8-bit channel, and the
	/// rectangle covers the whole page.
	/// </summary>
	private const string Grey = "0.4 g 0 0 200 200 re f";
	/// <summary>
	/// The text starts 10 points from the left and 120 up from the bottom in 40-point Helvetica, so
	/// it lies in the upper half of the page.
	/// </summary>
	private const string Text = "BT /F1 40 Tf 10 120 Td (Evviria) Tj ET ";

	/// <summary>
	/// ARGB values with full alpha, in the same form as GetPixel(...).ToArgb(), so pixels compare
	/// as plain ints.
	/// </summary>
	private static readonly int black = Color.Black.ToArgb(), white = Color.White.ToArgb();

	/// <summary>
	/// xUnit makes a new instance for each test, so every test gets its own random folder, which
	/// Dispose removes with all its files.
	/// </summary>
	private readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

	public PdfRasterizerTests()
	{
		Directory.CreateDirectory(folder);
	}

	public void Dispose()
	{
		Directory.Delete(folder, true);
	}

	// Writes a one-page PDF with the content stream and Helvetica as /F1.
	private string MakePdf(string content)
	{
		// Object i here becomes object i + 1 in the file, which is what the "2 0 R", "4 0 R" and
		// "5 0 R" references point to; /Length counts characters, the same as bytes because the
		// file is written as ASCII.
		string[] objects =
		{
			"<< /Type /Catalog /Pages 2 0 R >>",
			"<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
			"<< /Type /Page /Parent 2 0 R /MediaBox [0 0 200 200] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
			"<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream",
			"<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"
		};
		StringBuilder pdf = new StringBuilder("%PDF-1.4\n");
		// The subsection "0 6" holds the free head entry for object 0 plus one entry for each of
		// the five objects.
		StringBuilder xref = new StringBuilder("xref\n0 6\n0000000000 65535 f \n");
		for (int i = 0; i < objects.Length; i++)
		{
			// The offset is taken before the object is appended, so it is the byte position of "N
			// 0 obj"; each entry is exactly 20 bytes, as the xref table requires.
			xref.Append(pdf.Length.ToString("D10") + " 00000 n \n");
			pdf.Append((i + 1) + " 0 obj\n" + objects[i] + "\nendobj\n");
		}
		// pdf.Length is read before the xref text is appended, so startxref holds the offset of
		// the "xref" keyword.
		pdf.Append(xref + "trailer\n<< /Size 6 /Root 1 0 R >>\nstartxref\n" + pdf.Length + "\n%%EOF\n");
		string path = Path.Combine(folder, "page.pdf");
		File.WriteAllText(path, pdf.ToString(), Encoding.ASCII);
		return path;
	}

	private Bitmap Draw(string content, Evviria.PDF.Rasterizer.ImageFormat format, int width, int height)
	{
		string path = Path.Combine(folder, "out.img");
		new PdfRasterizer(MakePdf(content)).Draw(path, format, new FixedImageSize(width, height));
		// Reading the bytes into memory leaves no handle on out.img, so the folder can still be
		// deleted in Dispose.
		return new Bitmap(new MemoryStream(File.ReadAllBytes(path)));
	}

	private static HashSet<int> Colors(Bitmap image)
	{
		HashSet<int> colors = new HashSet<int>();
		for (int y = 0; y < image.Height; y++)
		{
			for (int x = 0; x < image.Width; x++)
			{
				colors.Add(image.GetPixel(x, y).ToArgb());
			}
		}
		return colors;
	}

	[Fact]
	public void PngRgbHasTheSizeAskedAndThePageColours()
	{
		// The 200-point page is scaled to 100 by 60, so x halves and y shrinks by 0.3: the bottom
		// squares fill rows 30 to 59, red in columns 0 to 49 and blue in 50 to 99, and (50, 15)
		// lies in the empty upper half.
		using (Bitmap image = Draw(Squares, new PngImageFormat(PngColorFormat.Rgb), 100, 60))
		{
			Assert.Equal(new Size(100, 60), image.Size);
			Assert.Equal(PixelFormat.Format24bppRgb, image.PixelFormat);
			Assert.Equal(Color.Red.ToArgb(), image.GetPixel(25, 45).ToArgb());
			Assert.Equal(Color.Blue.ToArgb(), image.GetPixel(75, 45).ToArgb());
			Assert.Equal(white, image.GetPixel(50, 15).ToArgb());
		}
	}

	[Theory]
	[InlineData(DitheringAlgorithm.FloydSteinberg, 100)]
	[InlineData(DitheringAlgorithm.ErrorDiffusion, 100)]
	[InlineData(DitheringAlgorithm.FloydSteinberg, 0)]
	public void UserPaletteHoldsOnlyItsColoursAndDithersByPercent(DitheringAlgorithm algorithm, int percent)
	{
		Color[] palette = { Color.Black, Color.White, Color.Red };
		HashSet<int> paletteColors = new HashSet<int>(palette.Select(c => c.ToArgb()));
		PngIndexedColorFormat format = new PngIndexedColorFormat(new UserPalette(palette), percent, algorithm);
		using (Bitmap image = Draw(Grey, new PngImageFormat(format), 40, 40))
		{
			Assert.Equal(PixelFormat.Format8bppIndexed, image.PixelFormat);
			Assert.Subset(paletteColors, new HashSet<int>(image.Palette.Entries.Select(c => c.ToArgb())));
			HashSet<int> colors = Colors(image);
			// Grey 0.4 lies between black (nearest) and white.
			Assert.Subset(paletteColors, colors);
			Assert.Contains(black, colors);
			// With 0 percent dithering every pixel takes the nearest colour, black, so white
			// appears only when dithering mixes it in.
			Assert.Equal(percent > 0, colors.Contains(white));
		}
	}

	[Fact]
	public void GifWithWebPaletteHoldsOnlyWebSafeColours()
	{
		GifImageFormat format = new GifImageFormat { ColorPalette = Palette.WebPalette, DitheringPercent = 100 };
		// The top band 0.3 0.6 0.9 is not web-safe, so dithering must mix palette colours there,
		// which gives more than three colours in all.
		using (Bitmap image = Draw("0.3 0.6 0.9 rg 0 100 200 100 re f " + Squares + Text, format, 100, 100))
		{
			Assert.Equal(PixelFormat.Format8bppIndexed, image.PixelFormat);
			HashSet<int> colors = Colors(image);
			Assert.True(colors.Count > 3);
			// Web-safe channels are multiples of 51 (0, 51, ..., 255), so each of red, green and
			// blue is taken out of the ARGB int and checked.
			Assert.All(colors, c => Assert.True((c >> 16 & 255) % 51 == 0 && (c >> 8 & 255) % 51 == 0 && (c & 255) % 51 == 0));
		}
	}

	[Theory]
	[InlineData(true)]
	[InlineData(false)]
	public void AntiAliasingOffLeavesNoGreysOnBlackText(bool antiAliasing)
	{
		// Dithering is off, so any colour other than black and white can only come from the edges
		// of the glyphs.
		GifImageFormat format = new GifImageFormat { ColorPalette = Palette.WebPalette, DitheringPercent = 0, AntiAliasing = antiAliasing };
		using (Bitmap image = Draw(Text, format, 200, 200))
		{
			HashSet<int> colors = Colors(image);
			Assert.Contains(black, colors);
			colors.ExceptWith(new[] { black, white });
			Assert.Equal(antiAliasing, colors.Count > 0);
		}
	}

	[Theory]
	[InlineData(false)]
	[InlineData(true)]
	public void WindowsAndAutoPalettesKeepThePageColours(bool auto)
	{
		// The two palettes go through different encoders, indexed PNG for the Windows palette and
		// GIF for the automatic one.
		Palette palette = auto ? (Palette)new AutoPalette() : Palette.WindowsPalette;
		Evviria.PDF.Rasterizer.ImageFormat format = auto
			? (Evviria.PDF.Rasterizer.ImageFormat)new GifImageFormat { ColorPalette = palette }
			: new PngImageFormat(new PngIndexedColorFormat(palette, 100, DitheringAlgorithm.FloydSteinberg));
		using (Bitmap image = Draw(Squares, format, 100, 100))
		{
			Assert.Equal(PixelFormat.Format8bppIndexed, image.PixelFormat);
			// Red, blue and white must come through exactly, with no dithered extras even at 100
			// percent.
			Assert.Equal(new HashSet<int> { Color.Red.ToArgb(), Color.Blue.ToArgb(), white }, Colors(image));
		}
	}

	[Fact]
	public void AutoPaletteNeverExceedsMaxPaletteSize()
	{
		GifImageFormat format = new GifImageFormat { ColorPalette = new AutoPalette { MaxPaletteSize = 4 } };
		using (Bitmap image = Draw("0.3 0.6 0.9 rg 0 100 200 100 re f " + Squares + Text, format, 100, 100))
		{
			// Both the colours used in the pixels and the distinct palette entries must stay
			// between 2 and 4.
			Assert.InRange(Colors(image).Count, 2, 4);
			Assert.InRange(image.Palette.Entries.Select(c => c.ToArgb()).Distinct().Count(), 2, 4);
		}
	}

	[Theory]
	[InlineData(0, false)]
	[InlineData(257, false)]
	[InlineData(1, true)]
	[InlineData(256, true)]
	public void MaxPaletteSizeTakesOnlyOneTo256(int size, bool taken)
	{
		// Starting at 100 shows that a rejected value leaves the previous one in place.
		AutoPalette palette = new AutoPalette { MaxPaletteSize = 100 };
		if (taken)
		{
			palette.MaxPaletteSize = size;
		}
		else
		{
			Assert.Throws<PdfRasterizerException>(() => palette.MaxPaletteSize = size);
		}
		Assert.Equal(taken ? size : 100, palette.MaxPaletteSize);
	}

	[Theory]
	[InlineData(null)]
	[InlineData("This is not a PDF.")]
	public void MissingOrNonPdfFileRaisesPdfRasterizerException(string text)
	{
		string path = Path.Combine(folder, "input.pdf");
		// For null no file is written, and the folder is new, so the path does not exist.
		if (text != null)
		{
			File.WriteAllText(path, text);
		}
		Assert.Throws<PdfRasterizerException>(() => new PdfRasterizer(path));
	}
}
