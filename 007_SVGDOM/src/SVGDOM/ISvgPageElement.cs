namespace SVGDOM
{
	/// <summary>
	/// The page element: one page of a pageSet.
	/// </summary>
	public interface ISvgPageElement : ISvgElement
	{
	}
}
