/*
 * Style element contract with four read-write strings: media, title, type and xmlspace.
 */
namespace SVGDOM
{	
	public interface ISvgStyleElement : ISvgElement, DOM.IElement, DOM.INode
	{
		string media
		{
			set;
			get;
		}
		string title
		{
			set;
			get;
		}
		string type
		{
			set;
			get;
		}
		string xmlspace
		{
			set;
			get;
		}
	}
}
