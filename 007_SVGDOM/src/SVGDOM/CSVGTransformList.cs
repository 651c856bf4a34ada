using System.Collections;

namespace SVGDOM
{
	/// <summary>
	/// Transform list; items are held as given, so getItem returns the live transform.
	/// </summary>
	internal class CSVGTransformList : ISvgTransformList
	{
		private ArrayList objectList = new ArrayList();

		#region ISvgTransformList Members

		public ISvgTransform appendItem(ISvgTransform newItem)
		{
			objectList.Add(newItem);
			return newItem;
		}

		public void clear()
		{
			objectList.Clear();
		}

		/// <summary>
		/// Replaces the list by one matrix transform, the product of all items in order; null
		/// when the list is empty.
		/// </summary>
		public ISvgTransform consolidate()
		{
			if (objectList.Count == 0)
				return null;
			CSVGTransform consolidated = new CSVGTransform();
			foreach (ISvgTransform item in objectList)
				consolidated.setMatrix(item.matrix);
			return initialize(consolidated);
		}

		public ISvgTransform createSVGTransformFromMatrix(ISvgMatrix matrix)
		{
			CSVGTransform transform = new CSVGTransform();
			transform.setMatrix(matrix);
			return transform;
		}

		public ISvgTransform getItem(ulong index)
		{
			return objectList[(int)index] as ISvgTransform;
		}

		public ISvgTransform initialize(ISvgTransform newItem)
		{
			objectList.Clear();
			return appendItem(newItem);
		}

		public ISvgTransform insertItemBefore(ISvgTransform newItem, ulong index)
		{
			objectList.Insert((int)index, newItem);
			return newItem;
		}

		public ISvgTransform removeItem(ulong index)
		{
			ISvgTransform val = objectList[(int)index] as ISvgTransform;
			objectList.RemoveAt((int)index);
			return val;
		}

		public ISvgTransform replaceItem(ISvgTransform newItem, ulong index)
		{
			objectList[(int)index] = newItem;
			return newItem;
		}

		public ulong numberOfItems
		{
			get
			{
				return (ulong)objectList.Count;
			}
		}

		#endregion
	}
}
