/*
 * Marker contract with an animated size, reference point, units and orientation, plus view-box
 * fitting, styling and language mixins.
 */
namespace SVGDOM
{	
	public interface ISvgMarkerElement : ISvgElement, ISvgLangSpace, ISvgExternalResourcesRequired, ISvgStylable, ISvgFitToViewBox, DOM.IElement, DOM.INode
	{		
		/// <summary>
		/// orientAngle and orientType are read-only here, so orientation changes only through
		/// setOrientToAngle or setOrientToAuto.
		/// </summary>
		void setOrientToAngle(ISvgAngle angle);
		void setOrientToAuto();

		ISvgAnimatedLength markerHeight {get;}
		ISvgAnimatedEnumeration markerUnits {get;}
		ISvgAnimatedLength markerWidth {get;}
		ISvgAnimatedAngle orientAngle {get;}
		ISvgAnimatedEnumeration orientType {get;}
		ISvgAnimatedLength refX {get;}
		ISvgAnimatedLength refY {get;}
	}
}
