namespace SVGDOM
{
	/// <summary>
	/// ISvgElement
	/// </summary>
	public interface ISvgElement :
		DOM.IElement,
		DOM.IXmlElement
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
	}
}
