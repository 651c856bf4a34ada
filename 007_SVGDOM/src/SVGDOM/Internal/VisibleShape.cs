using System.Drawing;

namespace SVGDOM.Internal
{
	/// <summary>
	/// Summary description for VisibleShape.
	/// </summary>
	internal interface VisibleShape
	{
		/// <summary>
		/// Set as well as read, so the owner can store the bounds it computed.
		/// </summary>
		RectangleF bounds{get;set;}
	}
}
