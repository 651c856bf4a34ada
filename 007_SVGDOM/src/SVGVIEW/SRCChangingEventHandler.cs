namespace SVGVIEW
{
	/// <summary>
	/// Summary description for SRCChangingEventHandler.
	/// </summary>
	public delegate void SRCChangingEventHandler(string url,ref bool bCancel);
}
