/*
 * Filter container contract with animated x, y, width and height lengths, unit enumerations for
 * the filter and for its primitives, and a resolution pair for the two axes.
 */
namespace SVGDOM
{
	public interface ISvgFilterElement : ISvgElement , ISvgURIReference, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, DOM.IElement, DOM.INode
	{		
		/// <summary>
		/// Sets both resolution axes in one call; the ulong parameters cannot carry negative
		/// values, although the getters below return animated integers.
		/// </summary>
		void setFilterRes(ulong filterResX, ulong filterResY);

		ISvgAnimatedInteger filterResX {get;}
		ISvgAnimatedInteger filterResY {get;}
		ISvgAnimatedEnumeration filterUnits {get;}
		ISvgAnimatedLength height {get;}
		ISvgAnimatedEnumeration primitiveUnits {get;}
		ISvgAnimatedLength width {get;}
		ISvgAnimatedLength x {get;}
		ISvgAnimatedLength y {get;}

	}
}
