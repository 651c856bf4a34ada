namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgZoomAndPan.
	/// </summary>
	public interface ISvgZoomAndPan
	{
		/// <summary>
		/// Get/Set the zoom and pan method.
		/// </summary>
		SVGZoomAndPanType zoomAndPan{get;set;}
	}
}
