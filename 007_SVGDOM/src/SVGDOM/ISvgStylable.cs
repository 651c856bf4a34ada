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
		#region Properties
		/// <summary>
		/// Get/Set the class.
		/// </summary>
		string className{get;set;}
		/// <summary>
		/// Get the style.
		/// </summary>
		ICssStyleDeclaration style{get;}
		#endregion
	}
}
