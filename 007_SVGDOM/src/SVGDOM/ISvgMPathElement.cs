namespace SVGDOM
{
	/// <summary>
	/// The mpath element: refers by href to the path an animateMotion follows.
	/// </summary>
	public interface ISvgMPathElement : ISvgElement, ISvgURIReference
	{
	}
}
