/*
 * List contract over ISvgNumber items with append, clear, initialize, and get, insert, replace and
 * remove by ulong index, plus a read-only numberOfItems.
 */
namespace SVGDOM
{	
	public interface ISvgNumberList
	{		
		ISvgNumber appendItem(ISvgNumber newItem);
		void clear();
		ISvgNumber getItem(ulong index);
		ISvgNumber initialize(ISvgNumber newItem);
		ISvgNumber insertItemBefore(ISvgNumber newItem, ulong index);
		ISvgNumber removeItem(ulong index);
		ISvgNumber replaceItem(ISvgNumber newItem, ulong index);

		ulong numberOfItems {get;}
	}
}
