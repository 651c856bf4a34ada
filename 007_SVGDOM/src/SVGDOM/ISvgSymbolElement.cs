namespace SVGDOM
{
	/// <summary>
	/// The symbol element: a template drawn only where a use element refers to it.
	/// </summary>
	public interface ISvgSymbolElement : ISvgElement
	{
	}
}
