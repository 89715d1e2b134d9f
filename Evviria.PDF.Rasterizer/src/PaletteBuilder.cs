internal abstract class PaletteBuilder
{
	internal Rgb[] colors;

	internal abstract int GetColorIndex(byte r, byte g, byte b);

	internal abstract void Build();

	internal abstract void Clear();

	/// <summary>
	/// Counts a pixel of the page; only builders that build from the page use it.
	/// </summary>
	internal virtual void AddColor(byte r, byte g, byte b)
	{
	}

	virtual internal Rgb[] Colors
	{
		// Returns the colors array itself, not a copy, so changes are shared.
		get { return colors; }
		set { colors = value; }
	}

	public PaletteBuilder()
	{
	}
}
