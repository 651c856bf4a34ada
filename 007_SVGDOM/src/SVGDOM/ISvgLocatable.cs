/*
 * A mixin for bounding-box and transform-matrix queries, and for the nearest and farthest viewport
 * elements.
 */
namespace SVGDOM
{	
	public interface ISvgLocatable
	{		
		ISvgRect getBBox();
		ISvgMatrix getCTM();
		ISvgMatrix getScreenCTM();
		ISvgMatrix getTransformToElement(ISvgElement element);

		ISvgElement farthestViewportElement {get;}
		ISvgElement nearestViewportElement {get;}
	}
}
