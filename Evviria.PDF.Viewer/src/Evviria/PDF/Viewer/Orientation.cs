namespace Evviria.PDF.Viewer
{
	/// <summary>
	/// Each value times 90 gives the clockwise rotation in degrees. For example,
	/// RotatedCounterClockwise90d is 3, which is 270 degrees clockwise. Keep this order.
	/// </summary>
	public enum Orientation
	{
		Normal,
		RotatedClockwise90d,
		Rotated180d,
		RotatedCounterClockwise90d
	}
}
