namespace SVGDOM.Extended
{
	/// <summary>
	/// Summary description for EndEventHandler.
	/// </summary>
	public delegate bool EndEventHandler();
}
