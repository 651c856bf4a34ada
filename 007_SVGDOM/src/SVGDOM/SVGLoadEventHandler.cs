using System;

namespace SVGDOM
{
	/// <summary>
	/// Delegate called when a document is loaded.
	/// </summary>
	public delegate void SVGLoadEventHandler();
}
