using System;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for updating the URL.  This is called before the URL is changed.
	/// </summary>
	public delegate void DocumentChangingEventHandler();
}
