namespace SVGDOM
{
	/// <summary>
	/// The animate element: interpolates one attribute or property over time.
	/// </summary>
	public interface ISvgAnimateElement : ISvgAnimationElement
	{
	}
}
