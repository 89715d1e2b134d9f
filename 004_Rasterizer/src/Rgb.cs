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
	/// <summary>
	/// Reads and writes only the red component; g and b stay unchanged.
	/// </summary>
	internal byte _Deleted
	{
		get { return r; }
		set { r = value; }
	}
}
