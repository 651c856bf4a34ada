namespace SVGVIEW
{
	/// <summary>
	/// The mouse position while panning or selecting.
	/// </summary>
	internal enum PanRegion
	{
		/// <summary>
		/// Zero is none, so a default value means no pan direction.
		/// </summary>
		PanNone,
		PanEast,
		PanWest,
		PanNorth,
		PanSouth,
		PanNorthEast,
		PanNorthWest,
		PanSouthEast,
		PanSouthWest
	}
}
