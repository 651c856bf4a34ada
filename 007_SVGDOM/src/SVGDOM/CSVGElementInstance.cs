using System;

namespace SVGDOM
{
	/// <summary>
	/// Element instance feature set.
	/// </summary>
	internal class CSVGElementInstance : ISvgElementInstance
	{
		private ISvgElement _parentNode;
		private ISvgElement _svgElement;
		private ISvgUseElement _useElement;
		
		public CSVGElementInstance(ISvgElement elemInstance, ISvgUseElement useElement, ISvgElement parentNode)
		{
			// The instance keeps references to the element, its use element and its parent, but
			// every navigation property below returns null, so no instance tree is ever exposed.
			_svgElement = elemInstance;
			_useElement = useElement;
			_parentNode = parentNode;
		}

		internal void CleanUp()
		{
			_useElement = null;
			// RemoveAll runs before the reference is dropped, so the element's children and
			// attributes are cleared even if other holders still reference it.
			if (_svgElement != null)
				_svgElement.RemoveAll();
			_svgElement = null;
			_parentNode = null;
		}

		// ElementInstance members
		public ISvgElementInstanceList childNodes	{get {return null;}}
		public ISvgElement correspondingElement {get {return _svgElement;}}
		public ISvgUseElement correspondingUseElement {get {return _useElement;}}
		public ISvgElementInstance firstChild {get {return null;}}
		public ISvgElementInstance lastChild {get {return null;}}
		public ISvgElementInstance nextSibling {get {return null;}}
		public ISvgElementInstance parentNode {get {return null;}}
		public ISvgElementInstance previousSibling {get {return null;}}
	}

	/// <summary>
	/// SVGEmentInstanceList feature set.
	/// </summary>
	internal class CSVGElementInstanceList : ISvgElementInstanceList
	{
		//internal
		private System.Collections.ArrayList _elementInstanceList = new System.Collections.ArrayList();
		internal ISvgElementInstance appendItem(ISvgElementInstance newItem)
		{
			_elementInstanceList.Add(newItem);
			return newItem;
	    }


		// ElementInstanceList members
		public ISvgElementInstance item(ulong index)
		{
			// The ulong index is cast to int before the bound check, so an index above
			// int.MaxValue wraps and can pass this check.
			if (((int)index) >= _elementInstanceList.Count)
				return null;
            return (ISvgElementInstance)_elementInstanceList[(int)index];
		}

		/// <summary>
		/// Length counts every appended item, including duplicates and nulls, because appendItem
		/// does no checks.
		/// </summary>
		public ulong length {get {return (ulong)_elementInstanceList.Count;}}
	}
}
