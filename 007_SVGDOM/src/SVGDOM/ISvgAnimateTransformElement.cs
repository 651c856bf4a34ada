namespace SVGDOM
{
	/// <summary>
	/// The animateTransform element: animates the target's transform attribute.
	/// </summary>
	public interface ISvgAnimateTransformElement : ISvgAnimationElement
	{
	}
}
