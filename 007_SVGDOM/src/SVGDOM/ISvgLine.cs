using DOM;
using SVGDOM.Extended;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgLine.
	/// </summary>
	public interface ISvgLine:ISvgElement,IElement,INode,IXmlElement,IXmlNode,ISvgTests,ISvgLangSpace,
		ISvgExternalResourcesRequired,ISvgStylable,ISvgTransformable,ISvgLocatable,MouseEvents
	{
		#region Properties
		/// <summary>
		/// Get the line's start point.
		/// </summary>
		ISvgAnimatedLength x1{get;}
		/// <summary>
		/// Get the line's end point.
		/// </summary>
		ISvgAnimatedLength x2{get;}
		/// <summary>
		/// Get the line's start point.
		/// </summary>
		ISvgAnimatedLength y1{get;}
		/// <summary>
		/// Get the line's end point.
		/// </summary>
		ISvgAnimatedLength y2{get;}
		#endregion
	}
}
