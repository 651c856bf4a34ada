using System.Xml;

using DOM;
using SVGDOM.Extended;

namespace SVGDOM
{
	/// <summary>
	/// Lets the user interface with the svg element.
	/// </summary>
	public interface ISvgSvgElement : ISvgElement,IElement,INode,IXmlElement,IXmlNode,ISvgTests,ISvgLangSpace,ISvgExternalResourcesRequired,ISvgStylable,ISvgLocatable,ISvgFitToViewBox,ISvgZoomAndPan,MouseEvents
	{
		#region Properties
		/// <summary>
		/// Get/Set the default script language for the document.
		/// </summary>
		string contentScriptType{get;set;}
		/// <summary>
		/// Get/Set the default style sheet language for the document.
		/// </summary>
		string contentStyleType{get;set;}
		/// <summary>
		/// Get/Set the zoom level.
		/// </summary>
		float currentScale{get;set;}
		/// <summary>
		/// Get the pan position.
		/// </summary>
		ISvgPoint currentTranslate{get;}
		/// <summary>
		/// Get the current SVG view.
		/// </summary>
		ISvgViewSpec currentView{get;}
		/// <summary>
		/// Get the height of the element.
		/// </summary>
		ISvgAnimatedLength height{get;}
		/// <summary>
		/// Get a pixel to millimeter conversion for X.
		/// </summary>
		float pixelUnitToMillimeterX{get;}
		/// <summary>
		/// Get a pixel to millimeter conversion for Y.
		/// </summary>
		float pixelUnitToMillimeterY{get;}
		/// <summary>
		/// Get a screen pixel to millimeter for X.
		/// </summary>
		float screenPixelToMillimeterX{get;}
		/// <summary>
		/// Get a screen pixel to millimeter for Y.
		/// </summary>
		float screenPixelToMillimeterY{get;}
		/// <summary>
		/// Get/Set if the current view is used.
		/// </summary>
		bool useCurrentView{get;set;}
		/// <summary>
		/// Get the document drawing view port.
		/// </summary>
		ISvgRect viewport{get;}
		/// <summary>
		/// Get the width of the element.
		/// </summary>
		ISvgAnimatedLength width{get;}
		/// <summary>
		/// Get the x value of the element.
		/// </summary>
		ISvgAnimatedLength x{get;}
		/// <summary>
		/// Get the y value of the element.
		/// </summary>
		ISvgAnimatedLength y{get;}
		#endregion

		#region Methods

		/// <summary>
		/// Check if animations are paused.
		/// </summary>
		/// <returns>True if animations are paused.</returns>
		bool animationsPaused();
		/// <summary>
		/// Check if the element is contained within the defined rectangle.
		/// </summary>
		/// <param name="element">Element to enclose</param>
		/// <param name="rect">Rectangle to encase in</param>
		/// <returns>True if the element is wholly contained within the rectangle; otherwise, false.</returns>
		bool checkEnclosure(ISvgElement element,ISvgRect rect);
		/// <summary>
		/// Check if the element intersects the defined rectangle.
		/// </summary>
		/// <param name="element">Element to check for intersection</param>
		/// <param name="rect">Rectangle to intersect</param>
		/// <returns>True if the element instersects the rectangle; otherwise, false.</returns>
		bool checkIntersection(ISvgElement element,ISvgRect rect);
		/// <summary>
		/// Create an svg angle.
		/// </summary>
		/// <returns>An ISvgAngle.</returns>
		ISvgAngle createSVGAngle();
		/// <summary>
		/// Create an svg length.
		/// </summary>
		/// <returns>An ISvgLength.</returns>
		ISvgLength createSVGLength();
		/// <summary>
		/// Create an svg matrix.
		/// </summary>
		/// <returns>An ISvgMatrix.</returns>
		ISvgMatrix createSVGMatrix();
		/// <summary>
		/// Create an svg number.
		/// </summary>
		/// <returns>An ISvgNumber.</returns>
		ISvgNumber createSVGNumber();
		/// <summary>
		/// Create an svg point.
		/// </summary>
		/// <returns>An ISvgPoint.</returns>
		ISvgPoint createSVGPoint();
		/// <summary>
		/// Create an svg rect.
		/// </summary>
		/// <returns>An ISvgRect.</returns>
		ISvgRect createSVGRect();
		/// <summary>
		/// Create an svg transform.
		/// </summary>
		/// <returns>An ISvgTransform.</returns>
		ISvgTransform createSVGTransform();
		/// <summary>
		/// Create an svg transform from a matrix.
		/// </summary>
		/// <param name="matrix">Matrix to transform.</param>
		/// <returns>An ISvgTransform matrix.</returns>
		ISvgTransform createSVGTransformFromMatrix(ISvgMatrix matrix);
		/// <summary>
		/// Deselect everything.
		/// </summary>
		void deselectAll();
		/// <summary>
		/// Force a redraw.
		/// </summary>
		void forceRedraw();
		/// <summary>
		/// Get the current time.
		/// </summary>
		/// <returns>Returns a float relative to the start of the clock.  If animationsPaused is true, this time does not increase.</returns>
		float getCurrentTime();
		/// <summary>
		/// Get the element with a matching ID.
		/// </summary>
		/// <param name="elementId">Element Id to search for.</param>
		/// <returns>Returns the element requested.</returns>
		XmlElement getElementById(string elementId);
		/// <summary>
		/// Get the elements contained within the defined rectangle.
		/// </summary>
		/// <param name="rect">Enclosure rectangle</param>
		/// <param name="referenceElement">Reference element.</param>
		/// <returns>Returns a node list of all elements wholly contained within the rectangle.</returns>
		XmlNodeList getEnclosureList(ISvgRect rect,ISvgElement referenceElement);
		/// <summary>
		/// Get the intersecting element list contained within the defined rectangle.
		/// </summary>
		/// <param name="rect">Intersection rectangle</param>
		/// <param name="referenceElement">Reference element.</param>
		/// <returns>Returns a node list of all elements that intersect the rectangle.</returns>
		XmlNodeList getIntersectionList(ISvgRect rect,ISvgElement referenceElement);
		/// <summary>
		/// Pause all animations.
		/// </summary>
		void pauseAnimations();
		/// <summary>
		/// Set the current clock time.
		/// </summary>
		/// <param name="seconds">Number of seconds since the clock start.</param>
		void setCurrentTime(float seconds);
		/// <summary>
		/// Suspend redrawing of the document.
		/// </summary>
		/// <param name="max_wait_milliseconds">Maximum suspension time in milliseconds.</param>
		/// <returns>An ID to identify this suspension.</returns>
		ulong suspendRedraw(ulong max_wait_milliseconds);
		/// <summary>
		/// Unpause all animations.
		/// </summary>
		void unpauseAnimations();
		/// <summary>
		/// Unsuspend redrawing on the document by its ID.
		/// </summary>
		/// <param name="suspend_handle_id">Id representing the suspention.</param>
		void unsuspendRedraw(ulong suspend_handle_id);
		/// <summary>
		/// Unsuspend redrawing on all suspentions.
		/// </summary>
		void unsuspendRedrawAll();
		#endregion
	}
}
