namespace SVGDOM
{
	/// <summary>
	/// The polygon element: a closed shape through its points.
	/// </summary>
	public interface ISvgPolygonElement : ISvgElement, ISvgAnimatedPoints
	{
	}
}
