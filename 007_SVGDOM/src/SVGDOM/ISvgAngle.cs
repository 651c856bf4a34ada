/*
 * Declares an angle held as a value plus a unit. The unit type is passed in as a ushort but read
 * back as an SVGAngleType.
 */
namespace SVGDOM
{
	/// <summary>
	/// ISvgAngle
	/// </summary>
	public interface ISvgAngle
	{
		void convertToSpecifiedUnits(ushort unitType);
		void newValueSpecifiedUnits(ushort unitType, float valueInSpecifiedUnits);
		
		SVGAngleType unitType {
			get;
		}
		float value {
			get;
			set;
		}
		string valueAsString {
			get;
			set;
		}
		float valueInSpecifiedUnits {
			get;
			set;
		}
	}
}
