internal abstract class PaletteBuilder
{
	internal Rgb[] colors;

	internal abstract int GetColorIndex(byte r, byte g, byte b);

	internal abstract void Build();

	internal abstract void Clear();

	virtual internal Rgb[] _Deleted
	{
		// Returns the colors array itself, not a copy, so changes are shared.
		get { return colors; }
		set { colors = value; }
	}

	public PaletteBuilder()
	{
	}
}
