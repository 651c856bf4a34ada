/*
 * Page set contract with language, test, styling, transform and locating mixins, exposing one
 * animated string, Ref.
 */
namespace SVGDOM
{	
	public interface ISvgPageSetElement : ISvgElement, ISvgTests, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgTransformable, ISvgLocatable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedString Ref { get;}
	}
}
