/*
 * Matrix contract with six read-write float entries, a through f, and operations that each return
 * an ISvgMatrix: multiply, inverse, translate, scale, rotate, skew and flip.
 */
namespace SVGDOM
{	
	public interface ISvgMatrix
	{		
		ISvgMatrix flipX();
		ISvgMatrix	flipY();
		ISvgMatrix	inverse();
		ISvgMatrix	multiply(ISvgMatrix secondMatrix);
		ISvgMatrix	rotate(float angle);
		ISvgMatrix rotateFromVector(float x, float y );
		/// <summary>
		/// scale takes one factor for both axes, while scaleNonUniform below takes a separate
		/// factor for each.
		/// </summary>
		ISvgMatrix scale(float scaleFactor);
		ISvgMatrix scaleNonUniform(float scaleFactorX, float scaleFactorY);
		ISvgMatrix skewX(float angle);
		ISvgMatrix skewY(float angle);
		ISvgMatrix translate(float x, float y);

		float a
		{
			set;
			get;
		}
		float b
		{
			set;
			get;
		}
		float c
		{
			set;
			get;
		}
		float d
		{
			set;
			get;
		}

		float e
		{
			set;
			get;
		}
		float f
		{
			set;
			get;
		}
	}
}
