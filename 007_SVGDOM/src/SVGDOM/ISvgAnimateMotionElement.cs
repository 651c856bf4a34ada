namespace SVGDOM
{
	/// <summary>
	/// The animateMotion element: moves the target along a path.
	/// </summary>
	public interface ISvgAnimateMotionElement : ISvgAnimationElement
	{
	}
}
