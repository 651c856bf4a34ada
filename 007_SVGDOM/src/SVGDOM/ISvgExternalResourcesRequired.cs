/*
 * Exposes one read-only animated boolean, externalResourcesRequired, which several element
 * interfaces here inherit.
 */
namespace SVGDOM
{	
	public interface ISvgExternalResourcesRequired
	{		
		ISvgAnimatedBoolean externalResourcesRequired {get;}
	}
}
