namespace SVGDOM.Extended
{
	/// <summary>
	/// Summary description for BeginEventHandler.
	/// </summary>
	public delegate bool BeginEventHandler();
}
