/*
 * Pairs base and animated ushort enumeration codes; only the base value can be set.
 */
namespace SVGDOM
{
	public interface ISvgAnimatedEnumeration
	{
		ushort animVal
		{
			get;
		}

		ushort baseVal
		{
			get;
			set;
		}
	}
}
