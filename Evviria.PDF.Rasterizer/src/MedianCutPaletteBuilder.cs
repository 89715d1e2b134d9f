using System;
using System.Collections.Generic;

/// <summary>
/// Builds at most maxColors colours from the colours added, by median cut.
/// </summary>
internal class MedianCutPaletteBuilder : NearestColorPaletteBuilder
{
	private int maxColors;
	// Pixel count per colour, keyed 0xRRGGBB.
	private Dictionary<int, int> histogram = new Dictionary<int, int>();

	internal MedianCutPaletteBuilder(int maxColors)
		: base(new Rgb[0])
	{
		this.maxColors = maxColors;
	}

	internal override void AddColor(byte r, byte g, byte b)
	{
		int key = (r << 16) | (g << 8) | b;
		int count;
		histogram.TryGetValue(key, out count);
		histogram[key] = count + 1;
	}

	/// <summary>
	/// Splits the box whose colours spread widest in one channel at that channel's median pixel,
	/// until there are maxColors boxes or each holds one colour; each box gives its mean colour.
	/// </summary>
	internal override void Build()
	{
		int[] keys = new int[histogram.Count];
		int[] counts = new int[keys.Length];
		histogram.Keys.CopyTo(keys, 0);
		histogram.Values.CopyTo(counts, 0);
		// Each box is a range [start, end) of keys.
		List<int[]> boxes = new List<int[]> { new int[] { 0, keys.Length } };
		while (boxes.Count < maxColors)
		{
			int widest = -1, shift = 0, spread = 0;
			for (int i = 0; i < boxes.Count; i++)
			{
				for (int s = 0; s <= 16; s += 8)
				{
					int min = 255, max = 0;
					for (int k = boxes[i][0]; k < boxes[i][1]; k++)
					{
						int value = (keys[k] >> s) & 255;
						min = Math.Min(min, value);
						max = Math.Max(max, value);
					}
					if (max - min > spread)
					{
						spread = max - min;
						widest = i;
						shift = s;
					}
				}
			}
			if (widest < 0)
			{
				break;
			}
			int start = boxes[widest][0], end = boxes[widest][1];
			Array.Sort(keys, counts, start, end - start, Comparer<int>.Create((x, y) => ((x >> shift) & 255) - ((y >> shift) & 255)));
			long total = 0;
			for (int k = start; k < end; k++)
			{
				total += counts[k];
			}
			int split = start + 1;
			for (long sum = counts[start]; split < end - 1 && sum * 2 < total; split++)
			{
				sum += counts[split];
			}
			boxes[widest] = new int[] { start, split };
			boxes.Add(new int[] { split, end });
		}
		colors = new Rgb[boxes.Count];
		for (int i = 0; i < boxes.Count; i++)
		{
			long r = 0, g = 0, b = 0, n = 0;
			for (int k = boxes[i][0]; k < boxes[i][1]; k++)
			{
				r += (keys[k] >> 16) * (long)counts[k];
				g += ((keys[k] >> 8) & 255) * (long)counts[k];
				b += (keys[k] & 255) * (long)counts[k];
				n += counts[k];
			}
			colors[i] = new Rgb((byte)((r + n / 2) / n), (byte)((g + n / 2) / n), (byte)((b + n / 2) / n));
		}
		base.Clear();
	}

	/// <summary>
	/// Forgets the colours added and built.
	/// </summary>
	internal override void Clear()
	{
		histogram.Clear();
		colors = new Rgb[0];
		base.Clear();
	}
}
