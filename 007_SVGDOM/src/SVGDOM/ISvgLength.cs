/*
 * Length contract in which unitType is read-only, so units change only through
 * convertToSpecifiedUnits or newValueSpecifiedUnits; value, valueAsString and
 * valueInSpecifiedUnits can all be written.
 */
namespace SVGDOM
{	
	public interface ISvgLength
	{		
		void convertToSpecifiedUnits(SVGLengthType unitType);
		void newValueSpecifiedUnits( SVGLengthType unitType, float valueInSpecifiedUnits);

		SVGLengthType unitType {get;}
		float value
		{
			set;
			get;
		}
		string valueAsString
		{
			set;
			get;
		}
		float valueInSpecifiedUnits
		{
			set;
			get;
		}
	}
}
