using SVGDOM.Extended;
using DOM;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgTextPositioningElement.
	/// </summary>
	public interface ISvgTextPositioningElement:ISvgTextContentElement,ISvgElement,IElement,INode,IXmlElement,IXmlNode,
		ISvgTests,ISvgLangSpace,ISvgExternalResourcesRequired,ISvgStylable,MouseEvents
	{
		#region Properties
		/// <summary>
		/// Get the baseline shift.
		/// </summary>
		ISvgAnimatedString baselineShift{get;}
		/// <summary>
		/// Get the dx value.
		/// </summary>
		ISvgAnimatedLengthList dx{get;}
		/// <summary>
		/// Get the dy value.
		/// </summary>
		ISvgAnimatedLengthList dy{get;}
		/// <summary>
		/// Get the rotation value.
		/// </summary>
		ISvgAnimatedNumberList rotate{get;}
		/// <summary>
		/// Get the x list value.
		/// </summary>
		ISvgAnimatedLengthList x{get;}
		/// <summary>
		/// Get the y list value.
		/// </summary>
		ISvgAnimatedLengthList y{get;}
		#endregion
	}
}
