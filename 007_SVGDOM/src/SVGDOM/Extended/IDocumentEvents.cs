namespace SVGDOM.Extended
{
	/// <summary>
	/// Summary description for IDocumentEvents.
	/// </summary>
	internal interface IDocumentEvents
	{
		/// <summary>
		/// Raised after the change, with the element and the new address.
		/// </summary>
		event DocumentChangedEventHandler DocumentChanged;
		/// <summary>
		/// Raised before the change, with no arguments.
		/// </summary>
		event DocumentChangingEventHandler DocumentChanging;
		event DocumentContentChangedEventHandler DocumentContentChanged;
	}
}
