using DOM;
using SVGVIEW;

namespace SVGDOM
{
	/// <summary>
	/// Lets the user express the element values.
	/// </summary>
	public interface ISvgElement:IElement,INode,IXmlElement,IXmlNode
	{
		#region Properties
		/// <summary>
		/// Get/Set the ID.
		/// </summary>
		string id{get;set;}
		/// <summary>
		/// Get/Set the style string.
		/// </summary>
		string styleString{get;set;}
		#endregion

		#region Methods
		/// <summary>
		/// Scroll the element into view.
		/// </summary>
		void scrollIntoView();
		#endregion
	}
}
