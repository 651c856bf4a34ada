using DOM;
using SVGDOM.Extended;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgElementInstance.
	/// </summary>
	public interface ISvgElementInstance:IEventTarget,MouseEvents
	{
		#region Properties
		/// <summary>
		/// Get the child nodes.
		/// </summary>
		ISvgElementInstanceList childNodes{get;}
		/// <summary>
		/// Get the correspondent element.
		/// </summary>
		ISvgElement correspondingElement{get;}
		/// <summary>
		/// Get the correspondent use element.
		/// </summary>
		ISvgUseElement correspondingUseElement{get;}
		/// <summary>
		/// Get the first child.
		/// </summary>
		ISvgElementInstance firstChild{get;}
		/// <summary>
		/// Get the last child.
		/// </summary>
		ISvgElementInstance lastChild{get;}
		/// <summary>
		/// Get the next sibling.
		/// </summary>
		ISvgElementInstance nextSibling{get;}
		/// <summary>
		/// Get the element instance for the parent.
		/// </summary>
		ISvgElementInstance parentNode{get;}
		/// <summary>
		/// Get the preceeding sibling.
		/// </summary>
		ISvgElementInstance previousSibling{get;}
		#endregion
	}
}
