/*
 * Declares a single method that returns an ISvgDocument.
 */
namespace SVGDOM
{
    public interface IGetSVGDocument
    {
		ISvgDocument getSVGDocument();
    }
}
