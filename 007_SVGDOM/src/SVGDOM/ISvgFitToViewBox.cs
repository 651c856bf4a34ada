/*
 * A mixin that pairs an animated viewBox rectangle with its animated preserveAspectRatio setting.
 */
namespace SVGDOM
{
	public interface ISvgFitToViewBox
	{		
		ISvgAnimatedPreserveAspectRatio preserveAspectRatio {get;}
		ISvgAnimatedRect viewBox {get;}
	}
}
