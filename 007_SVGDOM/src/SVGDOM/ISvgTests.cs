namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgTests.
	/// </summary>
	public interface ISvgTests
	{
		/// <summary>
		/// Check if this element contains the extension.
		/// </summary>
		/// <param name="extension">Extension name</param>
		/// <returns>true if the extension is supported; otherwise, false.</returns>
		bool hasExtension(string extension);
		/// <summary>
		/// Get extension list.
		/// </summary>
		ISvgStringList requiredExtensions{get;}
		/// <summary>
		/// Get feature list.
		/// </summary>
		ISvgStringList requiredFeatures{get;}
		/// <summary>
		/// Get system languages supported.
		/// </summary>
		ISvgStringList systemLanguage{get;}
	}
}
