using DOM;
using SVGDOM.Extended;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgUseElement.
	/// </summary>
	public interface ISvgUseElement:ISvgElement,IElement,INode,IXmlElement,IXmlNode,ISvgURIReference,
		ISvgTests,ISvgLangSpace,ISvgExternalResourcesRequired,ISvgStylable,ISvgTransformable,ISvgLocatable
	{
		#region Properties
		/// <summary>
		/// Get the animation element.
		/// </summary>
		ISvgElementInstance animatedInstanceRoot{get;}
		/// <summary>
		/// Get height attribute.
		/// </summary>
		ISvgAnimatedLength height{get;}
		/// <summary>
		/// Get the element instance.
		/// </summary>
		ISvgElementInstance instanceRoot{get;}
		/// <summary>
		/// Get width attribute.
		/// </summary>
		ISvgAnimatedLength width{get;}
		/// <summary>
		/// Get x attribute.
		/// </summary>
		ISvgAnimatedLength x{get;}
		/// <summary>
		/// Get y attribute.
		/// </summary>
		ISvgAnimatedLength y{get;}
		#endregion
	}
}
