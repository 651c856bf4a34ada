namespace SVGDOM
{	
	/// <summary>
	/// Style access through class name, inline style and presentation attributes.
	/// </summary>
	public interface ISvgStylable
	{
		ICssValue GetPresentationAttribute(string name);

		ISvgAnimatedString ClassName {get;}
		ICssStyleDeclaration Style { get;}
	}
}
