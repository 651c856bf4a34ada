/*
 * Declares a transfer function element with an animated type enumeration, five animated number
 * parameters and an animated list of table values.
 */
namespace SVGDOM
{
	/// <summary>
	/// SVGComponentTransferFunctionElement
	/// </summary>
	public interface ISvgComponentTransferFunctionElement : ISvgElement,
													DOM.IElement,
													DOM.IXmlElement
	{
		ISvgAnimatedNumber amplitude
		{
			get;
		}
		ISvgAnimatedNumber exponent
		{
			get;
		}
		ISvgAnimatedNumber intercept
		{
			get;
		}
		ISvgAnimatedNumber offset
		{
			get;
		}
		ISvgAnimatedNumber slope
		{
			get;
		}

		ISvgAnimatedNumberList tableValues
		{
			get;
		}

		ISvgAnimatedEnumeration type
		{
			get;
		}
	}
}
