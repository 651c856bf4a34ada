namespace SVGVIEW
{
	/// <summary>
	/// Summary description for SRCXMLChangingEventHandler.
	/// </summary>
	public delegate void SRCXMLChangingEventHandler(string xml,ref bool bCancel);
}
