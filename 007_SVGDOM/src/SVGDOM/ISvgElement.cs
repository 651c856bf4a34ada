using DOM;

namespace SVGDOM
{
	/// <summary>
	/// ISvgElement
	/// </summary>
	public interface ISvgElement :
		DOM.IElement,
		DOM.IXmlElement,INode,IXmlNode
	{
		string Id
		{
			get;
			set;
		}

		string Xmlbase
		{
			get;
			set;
		}

		/// <summary>
		/// Get-only ancestry links; ViewportElement is typed ISvgElement, not ISvgSvgElement.
		/// </summary>
		ISvgSvgElement OwnerSVGElement
		{
			get;

		}

		ISvgElement ViewportElement
		{
			get;
		}
		#region Properties
		/// <summary>
		/// Get/Set the ID.
		/// </summary>
		string id{get;set;}
		/// <summary>
		/// Get/Set the style string.
		/// </summary>
		string styleString{get;set;}
		#endregion

		#region Methods
		/// <summary>
		/// Scroll the element into view.
		/// </summary>
		void scrollIntoView();
		#endregion
	}
}
