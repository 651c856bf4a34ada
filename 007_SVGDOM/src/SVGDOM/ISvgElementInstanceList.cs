/*
 * Declares an indexed list of element instances with an unsigned length.
 */
namespace SVGDOM
{
	public interface ISvgElementInstanceList
	{
		ISvgElementInstance item(ulong index);

		ulong length { get; }
	}
}
