/*
 * Script element contract with a read-write type string plus URI and external-resource mixins.
 */
namespace SVGDOM
{ 
	public interface ISvgScriptElement : ISvgElement, ISvgURIReference, ISvgExternalResourcesRequired,  DOM.IElement, DOM.INode
	{
		string type
		{
			set;
			get;
		}
	}
}
