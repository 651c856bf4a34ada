namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgURIReference.
	/// </summary>
	public interface ISvgURIReference
	{
		#region Properties
		/// <summary>
		/// Get the href (URI) string.
		/// </summary>
		ISvgAnimatedString href{get;}
		#endregion
	}
}
