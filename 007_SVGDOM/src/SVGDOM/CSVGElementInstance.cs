/*
 * Represents one element instantiated by a use element. It holds that element, the use element and
 * a parent element until CleanUp releases them. The tree-navigation properties all return null, so
 * an instance exposes no children or siblings. Mouse event subscriptions and BubbleEvents are
 * forwarded to the corresponding element through its MouseEvents interface, so handlers attached
 * here fire on that element. CSVGElementInstanceList keeps instances in the order they were
 * appended and looks them up by index.
 */
using System;
using SVGDOM.Extended;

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
			_svgElement = elemInstance;
			_useElement = useElement;
			_parentNode = parentNode;
		}

		/// <summary>
		/// Empties the corresponding element with RemoveAll and drops all three references.
		/// Afterwards the event accessors and BubbleEvents cannot be used, because Events is then
		/// null.
		/// </summary>
		internal void CleanUp()
		{
			_useElement = null;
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

		// MouseEvents members: the handlers go to the corresponding element, which is the one drawn and hit.
		private MouseEvents Events {get {return _svgElement as MouseEvents;}}
		/// <summary>
		/// Events is an as-cast, so an element that does not implement MouseEvents makes every
		/// subscription throw NullReferenceException.
		/// </summary>
		public event MouseClickEventHandler MouseClick {add {Events.MouseClick += value;} remove {Events.MouseClick -= value;}}
		public event MouseDoubleClickEventHandler MouseDoubleClick {add {Events.MouseDoubleClick += value;} remove {Events.MouseDoubleClick -= value;}}
		public event MouseDownEventHandler MouseDown {add {Events.MouseDown += value;} remove {Events.MouseDown -= value;}}
		public event MouseMoveEventHandler MouseMove {add {Events.MouseMove += value;} remove {Events.MouseMove -= value;}}
		public event MouseOutEventHandler MouseOut {add {Events.MouseOut += value;} remove {Events.MouseOut -= value;}}
		public event MouseOverEventHandler MouseOver {add {Events.MouseOver += value;} remove {Events.MouseOver -= value;}}
		public event MouseUpEventHandler MouseUp {add {Events.MouseUp += value;} remove {Events.MouseUp -= value;}}
		public bool BubbleEvents {get {return Events.BubbleEvents;} set {Events.BubbleEvents = value;}}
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
			// An index at or past Count returns null instead of throwing: with two items, item(1)
			// returns the second and item(2) returns null.
			if (((int)index) >= _elementInstanceList.Count)
				return null;
            return (ISvgElementInstance)_elementInstanceList[(int)index];
		}

		public ulong length {get {return (ulong)_elementInstanceList.Count;}}
	}
}
