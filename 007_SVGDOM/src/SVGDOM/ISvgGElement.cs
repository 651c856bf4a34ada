namespace SVGDOM
{
	/// <summary>
	/// The g element: groups its children.
	/// </summary>
	public interface ISvgGElement : ISvgElement
	{
	}
}
