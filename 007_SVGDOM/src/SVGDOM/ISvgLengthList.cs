/*
 * List contract over ISvgLength items with append, clear, initialize, and get, insert, replace and
 * remove by index; indices and numberOfItems are ulong, so negative positions cannot be passed.
 */
namespace SVGDOM
{	
	public interface ISvgLengthList
	{
		ISvgLength appendItem(ISvgLength newItem);
		void clear();
		ISvgLength getItem(ulong index);
		ISvgLength initialize(ISvgLength newItem);
		ISvgLength insertItemBefore(ISvgLength newItem, ulong index);
		ISvgLength removeItem(ulong index);
		ISvgLength replaceItem(ISvgLength newItem, ulong index);

		ulong numberOfItems {get;}
	}
}
