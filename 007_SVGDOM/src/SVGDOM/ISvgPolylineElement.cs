namespace SVGDOM
{
	/// <summary>
	/// The polyline element: an open shape through its points.
	/// </summary>
	public interface ISvgPolylineElement : ISvgElement, ISvgAnimatedPoints
	{
	}
}
