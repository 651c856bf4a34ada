namespace SVGDOM
{
	/// <summary>
	/// The set element: gives an attribute a value for the duration of the animation.
	/// </summary>
	public interface ISvgSetElement : ISvgAnimationElement
	{
	}
}
