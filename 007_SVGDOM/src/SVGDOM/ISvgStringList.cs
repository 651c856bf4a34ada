/*
 * List contract in which append, clear, initialize, and get, insert, replace and remove by ulong
 * index all work with plain string values.
 */
namespace SVGDOM
{	
	public interface ISvgStringList
	{
		string appendItem(string newItem);
		void clear();
		string getItem(ulong index);
		string initialize(string newItem);
		string insertItemBefore(string newItem, ulong index);
		string removeItem(ulong index);
		string replaceItem(string newItem, ulong index);

		ulong numberOfItems {get;}
	}
}
