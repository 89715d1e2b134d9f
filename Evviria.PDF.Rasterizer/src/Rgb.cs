/*
 * Holds an 8-bit colour for palette builders, convertible to an opaque System.Drawing Color.
 */
using System.Drawing;

internal struct Rgb
{
	byte r;
	byte g;
	byte b;

	internal Rgb(byte r, byte g, byte b)
	{
		this.r = r;
		this.g = g;
		this.b = b;
	}
	internal byte Red
	{
		get { return r; }
		set { r = value; }
	}

	/// <summary>
	/// Squared distance to a colour.
	/// </summary>
	internal int DistanceTo(byte r, byte g, byte b)
	{
		// Bytes promote to int, so the largest result, 3*255*255 = 195075, cannot overflow.
		return (this.r - r) * (this.r - r) + (this.g - g) * (this.g - g) + (this.b - b) * (this.b - b);
	}

	internal Color ToColor()
	{
		return Color.FromArgb(r, g, b);
	}
}
