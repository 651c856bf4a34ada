namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgTransform.
	/// </summary>
	public interface ISvgTransform
	{
		#region Methods
		/// <summary>
		/// Set the matrix equation.
		/// </summary>
		/// <param name="matrix">Matrix to store.</param>
		void setMatrix(ISvgMatrix matrix);
		/// <summary>
		/// Set the rotational value.
		/// </summary>
		/// <param name="angle">Angle rotation.</param>
		/// <param name="cx">X Offset.</param>
		/// <param name="cy">Y Offset.</param>
		void setRotate(float angle,float cx,float cy);
		/// <summary>
		/// Set the scalar value.
		/// </summary>
		/// <param name="sx">X Size.</param>
		/// <param name="sy">Y Size.</param>
		void setScale(float sx,float sy);
		/// <summary>
		/// Set the skew X value.
		/// </summary>
		/// <param name="angle">Horizontal skew angle.</param>
		void setSkewX(float angle);
		/// <summary>
		/// Set the skew Y value.
		/// </summary>
		/// <param name="angle">Vertical skew angle.</param>
		void setSkewY(float angle);
		/// <summary>
		/// Set the translation value.
		/// </summary>
		/// <param name="tx">X Offset.</param>
		/// <param name="ty">Y Offset.</param>
		void setTranslate(float tx,float ty);
		#endregion

		#region Properties
		/// <summary>
		/// Get angle value.
		/// </summary>
		float angle{get;}
		/// <summary>
		/// Get the matrix.
		/// </summary>
		ISvgMatrix matrix{get;}
		/// <summary>
		/// Get the transform type.
		/// </summary>
		SVGTransformType type{get;}
		#endregion
	}
}
