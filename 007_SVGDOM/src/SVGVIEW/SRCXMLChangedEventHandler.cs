namespace SVGVIEW
{
	/// <summary>
	/// Summary description for SRCXMLChangedEventHandler.
	/// </summary>
	public delegate void SRCXMLChangedEventHandler(string xml);
}
