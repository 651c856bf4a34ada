using DOM;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgViewElement.
	/// </summary>
	public interface ISvgViewElement:ISvgElement,IElement,INode,IXmlElement,IXmlNode,ISvgExternalResourcesRequired,
		ISvgFitToViewBox,ISvgZoomAndPan
	{
		/// <summary>
		/// Get the view target list.
		/// </summary>
		ISvgStringList viewTarget{get;}
	}
}
