namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgLangSpace.
	/// </summary>
	public interface ISvgLangSpace
	{
		/// <summary>
		/// These map to the xml:lang and xml:space attributes.
		/// </summary>
		string xmllang{get;set;}
		string xmlspace{get;set;}
	}
}
