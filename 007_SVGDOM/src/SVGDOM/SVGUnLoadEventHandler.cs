using System;

namespace SVGDOM
{
	/// <summary>
	/// Delegate called when a document is unloaded.
	/// </summary>
	public delegate void SVGUnLoadEventHandler();
}
