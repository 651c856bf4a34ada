/*
 * List contract over ISvgPathSeg items with append, clear, initialize, and get, insert, replace
 * and remove by ulong index, plus a read-only numberOfItems.
 */
namespace SVGDOM
{	
	public interface ISvgPathSegList
	{		
		// Path Segment List Methods:
		ISvgPathSeg appendItem(ISvgPathSeg newItem);
		void clear();
		ISvgPathSeg getItem(ulong index);
		ISvgPathSeg initialize(ISvgPathSeg newItem);
		ISvgPathSeg insertItemBefore(ISvgPathSeg newItem, ulong index);
		ISvgPathSeg removeItem(ulong index);
		ISvgPathSeg replaceItem(ISvgPathSeg newItem, ulong index);

		ulong numberOfItems {get;}
	}
}
