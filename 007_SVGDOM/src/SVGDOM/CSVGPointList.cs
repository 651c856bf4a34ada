/*
 * Point list backed by a PointF array that each change replaces or rewrites in place. It stores
 * copies of x and y rather than the given objects: getItem and removeItem return new CSVGPoint
 * instances, while the adding and replacing methods return the caller's own object.
 */
using Drw = System.Drawing;

namespace SVGDOM
{
	internal class CSVGPointList : ISvgPointList
	{
		internal Drw.PointF[] points = new Drw.PointF[0];
		public CSVGPointList()
		{
		}
		
		public ISvgPoint appendItem(ISvgPoint newItem)
		{
			Drw.PointF[] points2 = new Drw.PointF[points.GetLength(0)+1];
			for (int i=0; i<points.Length; i++)
			{
				points2[i] = points[i];
			}
			points2[points.Length] = new Drw.PointF(newItem.x, newItem.y);
			points = points2;
			return newItem;
		}
		
		public void clear()
		{
			points = new Drw.PointF[0];
		}
		
		public ISvgPoint getItem( ulong index)
		{
			Drw.PointF final = points[(int)index];
			return new CSVGPoint(final.X, final.Y);
		}

		public ISvgPoint initialize(ISvgPoint newItem)
		{
			clear();
			appendItem(newItem);
			return newItem;
		}

		/// <summary>
		/// Builds an array one longer than before, puts the new point at index and copies the rest
		/// in order. For [A, B] with index 1 the result is [A, new, B], and an index equal to the
		/// count appends. A larger index reads past the old array and throws
		/// IndexOutOfRangeException.
		/// </summary>
		public ISvgPoint insertItemBefore(ISvgPoint newItem,  ulong index)
		{
			Drw.PointF[] points2 = new Drw.PointF[points.GetLength(0)+1];
			int source = 0;
			for (int i=0; i<points2.Length; i++)
			{
				if (i == (int)index)
					points2[i] = new Drw.PointF(newItem.x, newItem.y);
				else
					points2[i] = points[source++];
			}
			points = points2;
			return newItem;
		}
		
		public ISvgPoint removeItem(ulong index)
		{
			Drw.PointF[] points2 = new Drw.PointF[points.GetLength(0)-1];
			Drw.PointF final = points[(int)index];
			int count = 0;
			for (int i=0; i<points.Length; i++)
			{
				if (i != (int)index )
				{
					points2[count] = points[i];
					count++;
				}
			}
			points = points2;
			return new CSVGPoint(final.X, final.Y);
		}
		
		public ISvgPoint replaceItem(ISvgPoint newItem, ulong index)
		{
			points[(int)index] = new Drw.PointF(newItem.x, newItem.y);
			return newItem;
		}

		public ulong numberOfItems
		{
			get	{ return (ulong) points.GetLength(0); }
		}
	}
}
