/*
 * Declares an ellipse element with animated lengths for the center x and y and for the x and y
 * radii, plus styling, transforms and mouse events.
 */
namespace SVGDOM
{
	public interface ISvgEllipseElement : ISvgElement,
						  DOM.IElement,
					      DOM.IXmlElement,
						  ISvgTests,
						  ISvgLangSpace,
						  ISvgExternalResourcesRequired,
						  ISvgStylable,
						  ISvgTransformable,
						  ISvgLocatable,
						  SVGDOM.Extended.MouseEvents
	{
		ISvgAnimatedLength cx {
			get;
		}
		
		ISvgAnimatedLength cy {
			get;
		}

		ISvgAnimatedLength rx
		{
			get;
		}
		
		ISvgAnimatedLength ry {
			get;
		}
	}
}
