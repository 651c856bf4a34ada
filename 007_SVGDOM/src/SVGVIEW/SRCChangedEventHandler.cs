using System;

namespace SVGVIEW
{
	/// <summary>
	/// Delegate for detecting changes to the SRC property.
	/// </summary>
	public delegate void SRCChangedEventHandler(string url);
}
