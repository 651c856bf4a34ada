namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgViewSpec.
	/// </summary>
	public interface ISvgViewSpec:ISvgZoomAndPan,ISvgFitToViewBox
	{
		#region Properties
		/// <summary>
		/// Get the preserve aspect ratio in string form.
		/// </summary>
		string preserveAspectRatioString{get;}
		/// <summary>
		/// Get a list of transforms.
		/// </summary>
		ISvgTransformList transform{get;}
		/// <summary>
		/// Get the transform string.
		/// </summary>
		string transformString{get;}
		/// <summary>
		/// Get the view box string.
		/// </summary>
		string viewBoxString{get;}
		/// <summary>
		/// Get the element that set the view.
		/// </summary>
		ISvgElement viewTarget{get;}
		/// <summary>
		/// Get the value of viewTarget.
		/// </summary>
		string viewTargetString{get;}
		#endregion
	}
}
