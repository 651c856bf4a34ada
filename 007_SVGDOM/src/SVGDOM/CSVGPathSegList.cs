using System.Collections;

namespace SVGDOM
{
	/// <exclude/>
	internal class CSVGPathSegList : ISvgPathSegList
	{
		/// <summary>
		/// Holds item references, not copies, so a segment changed after insertion changes in the
		/// list too.
		/// </summary>
		private ArrayList objectList = new ArrayList();


		/// <summary>
		/// appendItem of CSVGPathSegList
		/// </summary>
		public ISvgPathSeg appendItem(ISvgPathSeg newItem)
		{
			// Duplicates and null are both accepted; the same segment may appear more than once.
			objectList.Add(newItem);
			return newItem;
		} // ISvgPathSeg appendItem(ISvgPathSeg newItem)


		/// <summary>
		/// clear of CSVGPathSegList
		/// </summary>
		public void clear()
		{
			objectList.Clear();
		}


		/// <summary>
		/// getItem of CSVGPathSegList
		/// </summary>
		public ISvgPathSeg getItem(ulong index)
		{
			// The index is cast from ulong to int; an index past the count throws
			// ArgumentOutOfRangeException, and a non-segment element comes back as null.
			return objectList[(int)index] as ISvgPathSeg;
		} // ISvgPathSeg getItem(ulong index)


		/// <summary>
		/// initialize of CSVGPathSegList
		/// </summary>
		public ISvgPathSeg initialize(ISvgPathSeg newItem)
		{
			// Clearing first leaves newItem as the only entry.
			objectList.Clear();
			return appendItem(newItem);
		} // ISvgPathSeg initialize(ISvgPathSeg newItem)


		/// <summary>
		/// insertItemBefore of CSVGPathSegList
		/// </summary>
		public ISvgPathSeg insertItemBefore(ISvgPathSeg newItem, ulong index)
		{
			// An index equal to the count appends; a larger one throws.
			objectList.Insert((int)index, newItem);
			return newItem;
		} // ISvgPathSeg insertItemBefore(ISvgPathSeg newItem, ulong index)


		public ulong numberOfItems
		{
			get { return (ulong)objectList.Count; }
		}


		/// <summary>
		/// removeItem of CSVGPathSegList
		/// </summary>
		public ISvgPathSeg removeItem(ulong index)
		{
			// Read before RemoveAt, because the slot holds a different item afterwards.
			ISvgPathSeg retSeg = objectList[(int)index] as ISvgPathSeg;
			objectList.RemoveAt((int)index);
			return retSeg;			
		} // ISvgPathSeg removeItem(ulong index)


		/// <summary>
		/// replaceItem of CSVGPathSegList
		/// </summary>
		public ISvgPathSeg replaceItem(ISvgPathSeg newItem, ulong index)
		{
			// The index must already exist; this cannot grow the list.
			objectList[(int)index] = newItem;
			return newItem;
		} // ISvgPathSeg replaceItem(ISvgPathSeg newItem, ulong index)

	} // CSVGPathSegList
}
