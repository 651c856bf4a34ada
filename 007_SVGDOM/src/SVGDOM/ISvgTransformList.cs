using System;

namespace SVGDOM
{
	/// <summary>
	/// Summary description for ISvgTransformList.
	/// </summary>
	public interface ISvgTransformList
	{
		#region Properties
		/// <summary>
		/// Get the number of items
		/// </summary>
		ulong numberOfItems{get;}
		#endregion

		#region Methods
		/// <summary>
		/// Append a transform.
		/// </summary>
		/// <param name="newItem">Transform to append.</param>
		/// <returns>New transform value.</returns>
		ISvgTransform appendItem(ISvgTransform newItem);
		/// <summary>
		/// Clear the list.
		/// </summary>
		void clear();
		/// <summary>
		/// Consolidation some attributes into a single object.
		/// </summary>
		/// <returns>Consolidated object.</returns>
		ISvgTransform consolidate();
		/// <summary>
		/// Create a transform from a matrix equation.
		/// </summary>
		/// <param name="matrix">Matrix to use as a transformation.</param>
		/// <returns>An ISvgTransform.</returns>
		ISvgTransform createSVGTransformFromMatrix(ISvgMatrix matrix);
		/// <summary>
		/// Get an item from the list.
		/// </summary>
		/// <param name="index">Offset.</param>
		/// <returns>Transform item at offset.</returns>
		ISvgTransform getItem(ulong index);
		/// <summary>
		/// Initialize an item to a known value.
		/// </summary>
		/// <param name="newItem">Transform item.</param>
		/// <returns>An item to track the list change.</returns>
		ISvgTransform initialize(ISvgTransform newItem);
		/// <summary>
		/// Insert an item at a particular offset.
		/// </summary>
		/// <param name="newItem">Transform item to add.</param>
		/// <param name="index">Offset from the beginning.</param>
		/// <returns>Object used to track the list.</returns>
		ISvgTransform insertItemBefore(ISvgTransform newItem,ulong index);
		/// <summary>
		/// Remove an item.
		/// </summary>
		/// <param name="index">Absolute index in the list to remove.</param>
		/// <returns>Removed item.</returns>
		ISvgTransform removeItem(ulong index);
		/// <summary>
		/// Replace an item with another item.
		/// </summary>
		/// <param name="newItem">New item.</param>
		/// <param name="index">Index to replace.</param>
		/// <returns>Replacement item scucess.</returns>
		ISvgTransform replaceItem(ISvgTransform newItem,ulong index);
		#endregion
	}
}
