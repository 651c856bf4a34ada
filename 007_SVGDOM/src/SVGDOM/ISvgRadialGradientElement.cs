/*
 * Gradient contract that adds five animated lengths, cx, cy, fx, fy and r, to the members of
 * ISvgGradientElement.
 */
namespace SVGDOM
{	
	public interface ISvgRadialGradientElement : ISvgGradientElement, ISvgElement, ISvgURIReference, ISvgExternalResourcesRequired, ISvgStylable, DOM.IElement, DOM.INode
	{		
		ISvgAnimatedLength cx {get;}
		ISvgAnimatedLength cy {get;}
		ISvgAnimatedLength fx {get;}
		ISvgAnimatedLength fy {get;}
		ISvgAnimatedLength r {get;}
	}
}
