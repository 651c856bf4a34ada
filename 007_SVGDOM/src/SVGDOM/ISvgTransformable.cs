namespace SVGDOM
{
	/// <summary>
	/// Make objects supporting this inteface compatible with the other
	/// Transformation parts of SVG
	/// </summary>
	public interface ISvgTransformable : ISvgLocatable
	{
		/// <summary>
		/// Get the transformation.
		/// </summary>
		ISvgAnimatedTransformList transform{get;}
	}
}
