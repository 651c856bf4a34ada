namespace SVGDOM
{
	/// <summary>
	/// The metadata element: data about the document, not drawn.
	/// </summary>
	public interface ISvgMetadataElement : ISvgElement
	{
	}
}
