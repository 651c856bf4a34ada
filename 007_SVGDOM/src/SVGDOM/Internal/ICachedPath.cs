using System.Drawing.Drawing2D;

namespace SVGDOM.Internal
{
	/// <summary>
	/// Summary description for ICachedPath.
	/// </summary>
	interface ICachedPath
	{
		/// <summary>
		/// A path assembled for reuse by this element.
		/// </summary>
		GraphicsPath AssembledPath{get;}
	}
}
