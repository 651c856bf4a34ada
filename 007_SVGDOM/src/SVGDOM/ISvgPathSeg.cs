/*
 * Base segment contract with a read-only type enumeration and its letter string form.
 */
namespace SVGDOM
{ 
	public interface ISvgPathSeg
	{		
		SVGPathSegType pathSegType {get;}
		string pathSegTypeAsLetter {get;}
	}
}
