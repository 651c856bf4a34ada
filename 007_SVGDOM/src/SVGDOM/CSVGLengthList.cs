/*
 * Keeps an ordered list of ISvgLength items in an ArrayList behind DOM-style list operations;
 * ulong indices are cast to int, and an out-of-range index raises ArgumentOutOfRangeException from
 * the ArrayList.
 */
using System.Collections;

namespace SVGDOM
{
	internal class CSVGLengthList:ISvgLengthList 
	{
		private ArrayList		objectList = new ArrayList();

		#region IMPLEMENTATION

		public CSVGLengthList()
		{
		}
		#endregion IMPLEMENTATION
		#region ISvgLengthList Members

		public ISvgLength appendItem(ISvgLength newItem)
		{
			objectList.Add(newItem);
			return newItem;
		}

		public ISvgLength	getItem(ulong index)
		{
			return objectList[(int)index] as ISvgLength;
		}

		/// <summary>
		/// Empties the list and leaves newItem as its only entry.
		/// </summary>
		public ISvgLength	initialize(ISvgLength newItem)
		{
			objectList.Clear();
			return appendItem(newItem);
		}

		public ISvgLength	insertItemBefore(ISvgLength newItem, ulong index)
		{
			objectList.Insert((int)index, newItem);
			return newItem;
		}

		public ISvgLength	removeItem(ulong index)
		{
			ISvgLength val = objectList[(int)index] as ISvgLength;
			objectList.RemoveAt((int)index);
			return val;
		}

		public ISvgLength	replaceItem(ISvgLength newItem, ulong index)
		{
			objectList[(int)index] = newItem;
			return newItem;
		}

		public ulong		numberOfItems
		{
			get
			{
				return (ulong)objectList.Count;
			}
		}

		public void clear()
		{
			objectList.Clear();
		}
		#endregion
	}
}
