using System.Collections.Generic;

/// <summary>
/// Maps colours to the nearest of its colours; fixed palettes use it as it is.
/// </summary>
internal class NearestColorPaletteBuilder : PaletteBuilder
{
	private Dictionary<int, int> cache = new Dictionary<int, int>();

	internal NearestColorPaletteBuilder(Rgb[] colors)
	{
		this.colors = colors;
	}

	internal override int GetColorIndex(byte r, byte g, byte b)
	{
		int key = (r << 16) | (g << 8) | b;
		int index;
		if (!cache.TryGetValue(key, out index))
		{
			int best = int.MaxValue;
			for (int i = 0; i < colors.Length; i++)
			{
				int distance = colors[i].DistanceTo(r, g, b);
				if (distance < best)
				{
					best = distance;
					index = i;
				}
			}
			cache[key] = index;
		}
		return index;
	}

	/// <summary>
	/// The colours are given; nothing to build.
	/// </summary>
	internal override void Build()
	{
	}

	/// <summary>
	/// Forgets the colours already looked up.
	/// </summary>
	internal override void Clear()
	{
		cache.Clear();
	}
}
