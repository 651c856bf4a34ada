using System.Drawing;

namespace SVGDOM.Internal
{
	/// <summary>
	/// Helper for text elements that are laid out together.
	/// </summary>
	internal interface TextHelper
	{
		/// <summary>
		/// Get/Set the bounding box of the rendered text.
		/// </summary>
		RectangleF bounds{get;set;}
		/// <summary>
		/// Reports whether this element is a simple element in the shared layout.
		/// </summary>
		bool IsSimpleElement{get;}
	}
}
