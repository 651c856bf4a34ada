using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Mouse events raised by an element.
	/// </summary>
	public interface MouseEvents
	{
		#region Events
		/// <summary>
		/// Event for setting the MouseClick.
		/// </summary>
		event MouseClickEventHandler MouseClick;
		/// <summary>
		/// Event for setting the DoubleClick.
		/// </summary>
		event MouseDoubleClickEventHandler MouseDoubleClick;
		/// <summary>
		/// Event for setting the MouseDown state.
		/// </summary>
		event MouseDownEventHandler MouseDown;
		/// <summary>
		/// Event for setting the MouseMove state.
		/// </summary>
		event MouseMoveEventHandler MouseMove;
		/// <summary>
		/// Event for setting the MouseOut state.
		/// </summary>
		event MouseOutEventHandler MouseOut;
		/// <summary>
		/// Event for setting the MouseOver state.
		/// </summary>
		event MouseOverEventHandler MouseOver;
		/// <summary>
		/// Event for setting the MouseUp state.
		/// </summary>
		event MouseUpEventHandler MouseUp;
		#endregion

		#region Properties
		/// <summary>
		/// Get/Set whether events bubble upward to the root element.
		/// </summary>
		bool BubbleEvents{get;set;}
		#endregion
	}
}
