namespace SVGDOM
{
	/// <summary>
	/// The animateColor element: animates a colour value.
	/// </summary>
	public interface ISvgAnimateColorElement : ISvgAnimationElement
	{
	}
}
