/*
 * Declares a clipping path element whose coordinate units are given by an animated enumeration,
 * ClipPathUnits.
 */
namespace SVGDOM
{
	public interface ISvgClipPathElement : ISvgElement,
						  DOM.IElement,
						  DOM.IXmlElement,
						  ISvgTests,
						  ISvgLangSpace,
						  ISvgExternalResourcesRequired,
						  ISvgStylable,
						  ISvgTransformable,
						  ISvgLocatable
	{
		ISvgAnimatedEnumeration ClipPathUnits
		{
			get;
		}
	}
}
