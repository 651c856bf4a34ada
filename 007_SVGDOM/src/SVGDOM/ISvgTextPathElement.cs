using SVGDOM.Extended;
using DOM;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgTextPathElement.
	/// </summary>
	public interface ISvgTextPathElement:ISvgTextContentElement,ISvgElement,IElement,INode,IXmlElement,IXmlNode,
		ISvgTests,ISvgLangSpace,ISvgExternalResourcesRequired,ISvgStylable,MouseEvents,ISvgURIReference
	{
		#region Properties
		/// <summary>
		/// Get the method enumeration value.
		/// </summary>
		ISvgAnimatedEnumeration method{get;}
		/// <summary>
		/// Get the spacing of the text.
		/// </summary>
		ISvgAnimatedEnumeration spacing{get;}
		/// <summary>
		/// Get start offset value.
		/// </summary>
		ISvgAnimatedLength startOffset{get;}
		#endregion
	}
}
