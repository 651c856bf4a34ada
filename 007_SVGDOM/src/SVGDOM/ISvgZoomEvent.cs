namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgZoomEvent.
	/// </summary>
	public interface ISvgZoomEvent
	{
		#region Properties
		/// <summary>
		/// Get the new scale.
		/// </summary>
		float newScale{get;}
		/// <summary>
		/// Get the new translation.
		/// </summary>
		ISvgPoint newTranslate{get;}
		/// <summary>
		/// Get the previous scale.
		/// </summary>
		float previousScale{get;}
		/// <summary>
		/// Get the previous translation.
		/// </summary>
		ISvgPoint previousTranslate{get;}
		/// <summary>
		/// Attempt to get a screen based rectangle.
		/// </summary>
		ISvgRect zoomRectScreen{get;}
		#endregion
	}
}
