/*
 * Filter primitive contract that also mixes in URI reference, language space and external-resource
 * interfaces, and adds an animated aspect-ratio setting.
 */
namespace SVGDOM
{
	public interface ISvgFEImageElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable, ISvgURIReference, ISvgLangSpace, ISvgExternalResourcesRequired, DOM.IElement, DOM.INode
	{
		
		ISvgAnimatedPreserveAspectRatio preserveAspectRatio {get;}
	}
}
