/*
 * List contract over ISvgPoint items with append, clear, initialize, and get, insert, replace and
 * remove by ulong index, plus a read-only numberOfItems.
 */
namespace SVGDOM
{	
	public interface ISvgPointList
	{		
		ISvgPoint appendItem(ISvgPoint newItem);
		void clear();
		ISvgPoint getItem(ulong index);
		ISvgPoint initialize(ISvgPoint newItem);
		ISvgPoint insertItemBefore(ISvgPoint newItem, ulong index);
		ISvgPoint removeItem(ulong index);
		ISvgPoint replaceItem(ISvgPoint newItem, ulong index);

		ulong numberOfItems {get;}
	}
}
