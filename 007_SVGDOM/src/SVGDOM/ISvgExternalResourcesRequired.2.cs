namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgExternalResourcesRequired.
	/// </summary>
	public interface ISvgExternalResourcesRequired
	{
		/// <summary>
		/// Get whether external resources are required.
		/// </summary>
		ISvgAnimatedBoolean externalResourcesRequired{get;}
	}
}
