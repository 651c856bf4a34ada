namespace SVGDOM
{
	/// <summary>
	/// Expose the attributes for an interface element.
	/// </summary>
	public interface ISvgStylable
	{
		#region Properties
		/// <summary>
		/// Get/Set the class.
		/// </summary>
		string className{get;set;}
		/// <summary>
		/// Get the style.
		/// </summary>
		ISvgCSSStyleDeclaration style{get;}
		#endregion
	}
}
