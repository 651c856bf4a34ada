/*
 * Filter primitive contract with one input, an animated deviation for each axis, and a single
 * setter for both.
 */
namespace SVGDOM
{
	public interface ISvgFEGaussianBlurElement : ISvgElement, ISvgFilterPrimitiveStandardAttributes, ISvgStylable , DOM.IElement, DOM.INode
	{
		/// <summary>
		/// Takes plain floats for both axes in one call, while the getters below expose each axis
		/// as a separate animated number.
		/// </summary>
		void setStdDeviation(float stdDeviationX, float stdDeviationY);

		ISvgAnimatedString in1 {get;}
		ISvgAnimatedNumber stdDeviationX {get;}
		ISvgAnimatedNumber stdDeviationY {get;}

	}
}
