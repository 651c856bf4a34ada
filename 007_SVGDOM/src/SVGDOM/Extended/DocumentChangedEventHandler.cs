using System;
using System.Xml;
using System.Xml.Serialization;

namespace SVGDOM.Extended
{
	/// <summary>
	/// Delegate for updating the URL.  This is called after the URL has changed.
	/// </summary>
	public delegate void DocumentChangedEventHandler(XmlElement sender,string url);
}
