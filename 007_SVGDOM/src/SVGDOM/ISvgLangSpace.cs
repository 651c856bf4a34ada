/*
 * A mixin of two read-write strings, xmllang and xmlspace.
 */
namespace SVGDOM
{	
	public interface ISvgLangSpace
	{
		string xmllang
		{
			get;
			set;
		}
		string xmlspace
		{
			get;
			set;
		}
	}
}
