using System;
using System.Drawing;

namespace SVGVIEW
{
	/// <summary>
	/// Delegate for computing the zoom in the SVGView object.
	/// </summary>
	public delegate void  ZoomEventHandler(RectangleF rectF);
}
