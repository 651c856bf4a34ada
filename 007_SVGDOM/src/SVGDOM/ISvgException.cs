/*
 * Exposes a read-only code of type SVGExceptionType for implementers to report.
 */
namespace SVGDOM
{	
	public interface ISvgException
	{
		
		// Exception Code
		SVGExceptionType code {get;}
	}
}
