/*
 * A point with read-write x and y; matrixTransform takes an ISvgMatrix and returns an ISvgPoint.
 */
namespace SVGDOM
{	
	public interface ISvgPoint
	{		
		ISvgPoint matrixTransform(ISvgMatrix matrix);
		float x
		{
			set;
			get;
		}
		float y
		{
			set;
			get;
		}

	}
}
